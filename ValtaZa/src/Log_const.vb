''' <summary>
''' The library's one logger, shared by every class.
''' </summary>
Friend Module Log_const
    Public MyGLog As New AocCommon.Log
End Module

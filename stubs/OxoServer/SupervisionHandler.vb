' Part of the stand-in of the PBX's XML API: the XmlSupervision operations.
Partial Public Class SupervisionHandler
    Private ReadOnly m_pbx As Pbx

    Public Sub New(ByVal pbx As Pbx)
        m_pbx = pbx
        AddHandler pbx.LineChanged, AddressOf OnLineChanged
    End Sub
End Class

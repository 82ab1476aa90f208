' Part of the stand-in of the PBX's XML API: the XmlOxo operations.
Partial Public Class OxoHandler
    Private ReadOnly m_pbx As Pbx

    Public Sub New(ByVal pbx As Pbx)
        m_pbx = pbx
    End Sub
End Class

' Part of the stand-in of the PBX's XML API: the XmlApp operations (startSubscribeApp, which opens
' the event channel, is served by PbxServer itself).
Imports ValtaZa.AppService

Partial Public Class AppHandler
    Private ReadOnly m_pbx As Pbx

    Public Sub New(ByVal pbx As Pbx)
        m_pbx = pbx
    End Sub

    Public Function stopSubscribeApp(ByVal invoke As StopSubscribeInvoke) As AlcStatus
        Dim s As New AlcStatus()
        If Not m_pbx.StopSubscribe(invoke.subscribeId) Then
            s.code = 2
            s.label = "Unknown subscription"
        End If
        Return s
    End Function
End Class

' Part of the stand-in of the PBX's XML API: an application's session on behalf of a line
' (loginFromApp) and its end (logout), as the supervision of a remote site uses them.
Imports ValtaZa.AppService

Partial Public Class AppHandler
    Public Function loginFromApp(ByVal invoke As AppLogin) As AlcLogonResult
        Dim user As User = m_pbx.UserByNumber(invoke.lineNumber)
        If user Is Nothing Then Throw New ArgumentException("Unknown line " & invoke.lineNumber)
        Dim result As New AlcLogonResult()
        result.status = New AlcStatus()
        result.status.label = "OK"
        result.sessionId = m_pbx.OpenSession(user, "app").Id
        result.userName = user.Login
        result.name = user.Name
        result.lineNumber = user.Number
        Return result
    End Function

    Public Function logout(ByVal sessionId As String) As AlcStatus
        Dim s As New AlcStatus()
        If m_pbx.Session(sessionId) Is Nothing Then
            s.code = PhoneHandler.UnknownSession
            s.label = "Unknown session"
        End If
        m_pbx.CloseSession(sessionId)
        Return s
    End Function
End Class

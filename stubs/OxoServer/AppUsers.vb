' Part of the stand-in of the PBX's XML API: the XmlApp operations on the application's users,
' that is the users with an open session.
Imports System.Linq
Imports ValtaZa.AppService

Partial Public Class Pbx
    ' The users with an open session, each once, in the order of the users' list.
    Public Function SessionUsers() As List(Of User)
        Return Users.FindAll(Function(u) m_sessions.Values.Any(Function(s) s.User Is u))
    End Function
End Class

Partial Public Class AppHandler

    Private Shared Function AppOk() As AlcStatus
        Dim s As New AlcStatus()
        s.label = "OK"
        Return s
    End Function

    Public Function countSubscribersNumber(ByVal applicationId As String) As SubscribersNumberResult
        Dim result As New SubscribersNumberResult()
        result.status = AppOk()
        result.total = m_pbx.SessionUsers().Count
        Return result
    End Function

    Public Function getUsersApp(ByVal applicationId As String) As GetUsersAppResult
        Dim result As New GetUsersAppResult()
        result.status = AppOk()
        result.users = m_pbx.SessionUsers().Select(Function(u)
                                                       Dim a As New ValtaZa.AppService.User()
                                                       a.name = u.Name
                                                       a.loginName = u.Login
                                                       a.mainNumber = u.Number
                                                       Return a
                                                   End Function).ToArray()
        result.total = result.users.Length
        Return result
    End Function
End Class

' Part of the stand-in of the PBX's XML API: the XmlOxo operations on the PBX's own data: its
' global properties, its clock and the users' profiles.
Imports ValtaZa.OxoService

Partial Public Class Pbx
    ' The system's global properties, as they were last set.
    Public GlobalProperties As New OXOGlobalProperties()
End Class

Partial Public Class OxoHandler

    ' 0 for a known session, 55 otherwise, as the phone service answers.
    Private Function DataSessionStatus(ByVal sessionId As String) As AlcStatus
        Dim s As New AlcStatus()
        If m_pbx.Session(sessionId) Is Nothing Then
            s.code = PhoneHandler.UnknownSession
            s.label = "Unknown session"
        Else
            s.label = "OK"
        End If
        Return s
    End Function

    Public Function getOXOGlobalProperties(ByVal sessionId As String) As OXOGlobalPropertiesResult
        Dim result As New OXOGlobalPropertiesResult()
        result.status = DataSessionStatus(sessionId)
        If result.status.code = 0 Then result.oxoGlobalProperties = m_pbx.GlobalProperties
        Return result
    End Function

    Public Function setOXOGlobalProperties(ByVal invoke As OXOGlobalPropertiesInvoke) As AlcStatus
        Dim s As AlcStatus = DataSessionStatus(invoke.sessionId)
        If s.code = 0 Then m_pbx.GlobalProperties = invoke.oxoGlobalProperties
        Return s
    End Function

    ' The PBX's clock.
    Public Function getOXOTime(ByVal remoteTime As Date) As OXOTimeResult
        Dim result As New OXOTimeResult()
        result.status = New AlcStatus()
        result.status.label = "OK"
        result.time = DateTime.Now
        Return result
    End Function

    ' The profile's voice mail number becomes the user's. AdminStatus carries no code, so an
    ' unknown session or user is a fault.
    Public Function setOXOUserProfile(ByVal invoke As setOXOUserProfileInvoke) As AdminStatus
        If m_pbx.Session(invoke.sessionId) Is Nothing Then Throw New ArgumentException("Unknown session")
        Dim user As User = m_pbx.UserByLogin(invoke.loginName)
        If user Is Nothing Then Throw New ArgumentException("Unknown user")
        user.VoiceMailNumber = invoke.oxoUserProfile.vmailNumber
        Return New AdminStatus()
    End Function
End Class

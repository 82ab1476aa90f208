' Part of the stand-in of the PBX's XML API: the XmlOxo user profile, which gives the number of
' the user's voice mail.
Imports ValtaZa.OxoService

Partial Public Class OxoHandler

    Public Function getOXOUserProfile(ByVal invoke As getOXOuserProfileInvoke) As OXOuserProfileResult
        Dim result As New OXOuserProfileResult()
        Dim user As User = m_pbx.UserByLogin(invoke.loginName)
        result.status = New AlcStatus()
        If m_pbx.Session(invoke.sessionId) Is Nothing Then
            result.status.code = PhoneHandler.UnknownSession
            result.status.label = "Unknown session"
        ElseIf user Is Nothing Then
            result.status.code = 2
            result.status.label = "Unknown user"
        Else
            result.status.label = "OK"
            result.oxoUserProfile = New OXOuserProfile()
            result.oxoUserProfile.vmailNumber = user.VoiceMailNumber
        End If
        Return result
    End Function
End Class

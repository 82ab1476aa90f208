' Part of the stand-in of the PBX's XML API: the XmlMessaging operations that only client
' applications call through XMLServices: capabilities, status, counters, loading and deleting all.
Imports ValtaZa.MessagingService

Partial Public Class MessagingHandler

    ' What this mailbox server does: voice messages by mailbox number, no e-mail gateway.
    Public Function getCapabilities(ByVal pSvcSessionId As String) As IMCapabilities
        Mail(pSvcSessionId)
        Dim c As New IMCapabilities()
        c.play = True
        c.pause = True
        c.record = True
        c.hangup = True
        c.forward = True
        c.append = True
        c.list = True
        c.delete = True
        c.get = True
        c.getDraft = True
        c.callBack = True
        c.events = True
        c.sendByMailboxNumber = True
        c.msgVoice = True
        c.msgNotifications = True
        c.fastforward = True
        c.fastbackward = True
        c.forwardNoHeader = True
        c.modifyVoiceMail = True
        c.notifyVoiceMail = True
        c.getMailBox = True
        c.setMailBox = True
        Return c
    End Function

    Public Function getStatus(ByVal pSvcSessionId As String) As IMResult
        Return Answer(Of IMResult)(Mail(pSvcSessionId))
    End Function

    Private Shared Function Counters(ByVal messages As List(Of IMMsgHeader)) As IMMsgCounters
        Dim c As New IMMsgCounters()
        For Each m As IMMsgHeader In messages
            Dim unRead As Integer = If(m.unRead, 1, 0)
            Select Case m.type
                Case IMMsgType.VOICE
                    c.totalVoice += 1
                    c.newVoice += unRead
                Case IMMsgType.FAX
                    c.totalFax += 1
                    c.newFax += unRead
                Case IMMsgType.EMAIL
                    c.totalEmail += 1
                    c.newEmail += unRead
            End Select
        Next
        Return c
    End Function

    Public Function getCounters(ByVal pSvcSessionId As String) As IMMsgCounters
        Return Counters(Mail(pSvcSessionId).Session.User.Messages)
    End Function

    ' From now on the session lists only messages of these types; returns their counters.
    Public Function loadMessages(ByVal pSvcSessionId As String, ByVal pFilters() As IMMsgType) As IMMsgCounters
        Dim ms As MailSession = Mail(pSvcSessionId)
        ms.Filter = pFilters
        Return Counters(New List(Of IMMsgHeader)(getMessages(pSvcSessionId, 0, Integer.MaxValue)))
    End Function

    Public Sub deleteAllMessages(ByVal pSvcSessionId As String)
        Dim user As User = Mail(pSvcSessionId).Session.User
        user.Messages.Clear()
        MailChanged(user)
    End Sub
End Class

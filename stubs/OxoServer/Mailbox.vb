' Part of the stand-in of the PBX's XML API: each user's voice mailbox (its messages from the data
' file, its mode and notification settings) and the state of a mailbox session.
Imports System.Xml
Imports ValtaZa.MessagingService

Partial Public Class User
    Public ReadOnly Messages As New List(Of IMMsgHeader)
    Public MailBoxMode As MailBoxMode = MailBoxMode.simple
    Public NotifyAddress As String
    Public NotifyOptions As NotifyVoiceMailOptions

    ' The number of unread messages of that type.
    Public Function NewMessages(ByVal type As IMMsgType) As Integer
        Return Messages.FindAll(Function(m) m.unRead AndAlso m.type = type).Count
    End Function
End Class

Partial Public Class Pbx
    ' The stand-in's own address (http://127.0.0.1:port), the base of the URLs it hands out.
    Public Address As String

    ' Gives each user the mailbox of the data file: the <message> elements of its <user>.
    Public Sub OpenMailboxes(ByVal address As String, ByVal dataFile As String)
        Me.Address = address
        Dim doc As New XmlDocument()
        doc.Load(dataFile)
        For Each u As User In Users
            u.Messages.Clear()
        Next
        For Each node As XmlElement In doc.SelectNodes("/users/user/message")
            Dim h As New IMMsgHeader()
            h.msgId = node.GetAttribute("id")
            h.from = node.GetAttribute("from")
            h.name = node.GetAttribute("name")
            h.subject = node.GetAttribute("subject")
            h.type = CType([Enum].Parse(GetType(IMMsgType), node.GetAttribute("type")), IMMsgType)
            h.unRead = node.GetAttribute("unread") = "true"
            h.length = CInt(node.GetAttribute("length"))
            h.date = XmlConvert.ToDateTime(node.GetAttribute("date"), XmlDateTimeSerializationMode.Utc)
            h.priority = IMMsgPriority.NORMAL
            h.callable = h.from <> ""
            h.forwardable = True
            h.callType = If(UserByNumber(h.from) Is Nothing, VMCallType.external, VMCallType.internal)
            h.replyAllowed = h.callType = VMCallType.internal
            UserByLogin(CType(node.ParentNode, XmlElement).GetAttribute("login")).Messages.Add(h)
        Next
    End Sub
End Class

' A mailbox session: the state of its voice session, the message it plays and where, and the
' recording it holds (with the message it forwards, if any).
Public Class MailSession
    Public Session As PbxSession
    Public State As IMState = IMState.LOGGED
    Public Playing As IMMsgHeader
    Public Position As Integer
    Public HasDraft As Boolean
    Public DraftLength As Integer
    Public RecordingSince As DateTime
    Public Forwarded As IMMsgHeader
    ' The message types loadMessages chose, or Nothing for all.
    Public Filter As IMMsgType()
End Class

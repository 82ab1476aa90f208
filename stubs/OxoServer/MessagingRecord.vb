' Part of the stand-in of the PBX's XML API: the XmlMessaging operations that record a message on
' the voice session and send it, or forward a message, to other mailboxes.
Imports System.Reflection
Imports ValtaZa.MessagingService

Partial Public Class MessagingHandler

    ''' <summary>
    ''' Timing a draft stands in for recording it. record and forward open a draft on a logged-in
    ''' mail session and note when recording began; forward first checks that the message may be
    ''' forwarded. append resumes from RECORD_IDLE, and send adds the rounded seconds elapsed, plus
    ''' the forwarded message's length, before handing a header factory to Deliver. Deliver calls
    ''' the factory once per distinct existing mailbox, so each copy gets its own message id, and it
    ''' reports empty numbers, unknown numbers and repeats without delivering to them. send and
    ''' cancel both clear the draft and the forwarded message and return the session to LOGGED,
    ''' while forwardNoHeader copies every public field of the original header instead of building a
    ''' new one.
    ''' </summary>
    Private Sub StartRecording(ByVal ms As MailSession)
        ms.RecordingSince = DateTime.Now
        SetState(ms, IMState.RECORD)
    End Sub

    ' The time recorded so far is added to the recording.
    Private Sub EndRecording(ByVal ms As MailSession)
        If ms.State = IMState.RECORD Then ms.DraftLength += CInt((DateTime.Now - ms.RecordingSince).TotalSeconds)
    End Sub

    ' A new recording, or an introduction to the message to forward.
    Private Function NewDraft(ByVal pSvcSessionId As String, ByVal forwardId As String) As IMResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        Require(ms, IMState.LOGGED)
        ms.Forwarded = If(forwardId Is Nothing, Nothing, Message(ms, forwardId))
        If ms.Forwarded IsNot Nothing AndAlso Not ms.Forwarded.forwardable Then Throw New InvalidOperationException("Message not forwardable")
        ms.HasDraft = True
        ms.DraftLength = 0
        StartRecording(ms)
        Return Answer(Of IMResult)(ms)
    End Function

    Public Function record(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String) As IMResult
        Return NewDraft(pSvcSessionId, Nothing)
    End Function

    Public Function forward(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String) As IMResult
        Return NewDraft(pSvcSessionId, pMessageId)
    End Function

    ' Records more at the end of the recording.
    Public Function append(ByVal pSvcSessionId As String) As IMResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        Require(ms, IMState.RECORD_IDLE)
        StartRecording(ms)
        Return Answer(Of IMResult)(ms)
    End Function

    Public Function cancel(ByVal pSvcSessionId As String) As IMResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        If Not ms.HasDraft Then Throw New InvalidOperationException("No recording")
        ms.HasDraft = False
        ms.Forwarded = Nothing
        SetState(ms, IMState.LOGGED)
        Return Answer(Of IMResult)(ms)
    End Function

    Public Function getDraftUrl(ByVal pSvcSessionId As String) As IMGetResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        Dim result As IMGetResult = Answer(Of IMGetResult)(ms)
        If ms.HasDraft Then result.urls = New String() {m_pbx.Address & "/voicemail/" & ms.Session.User.Login & "/draft-" & ms.Session.Id & ".wav"}
        Return result
    End Function

    ' Leaves a new message, made for each, in the mailbox of each destination (once per mailbox),
    ' and tells those mailboxes. Returns the destinations not reached, keyed by their mailbox
    ' number, with the cause: a mailbox that does not exist, one already reached, or an e-mail
    ' or VPIM address (the stand-in has no mail gateway).
    Private Function Deliver(ByVal destinations As IMDestination(), ByVal make As Func(Of IMMsgHeader)) As List(Of IMSendResultItem)
        Dim failed As New List(Of IMSendResultItem)
        Dim reached As New List(Of User)
        For Each d As IMDestination In destinations
            If d Is Nothing Then Continue For
            Dim target As User = m_pbx.UserByNumber(d.mailboxNumber)
            Dim item As New IMSendResultItem()
            item.key = d.mailboxNumber
            If String.IsNullOrEmpty(d.mailboxNumber) Then
                item.cause = IMSendResultCause.SMTP
            ElseIf target Is Nothing Then
                item.cause = IMSendResultCause.UNKNOWN
            ElseIf reached.Contains(target) Then
                item.cause = IMSendResultCause.DUPLICATE
            Else
                reached.Add(target)
                target.Messages.Add(make())
                MailChanged(target)
                Continue For
            End If
            failed.Add(item)
        Next
        Return failed
    End Function

    ' Sends the recording (with the message it forwards) from the session's mailbox.
    Public Function send(ByVal pSvcSessionId As String, ByVal pDestinations() As IMDestination, ByVal pHeaders As IMSendHeaders) As IMSendResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        If Not ms.HasDraft Then Throw New InvalidOperationException("No recording")
        EndRecording(ms)
        Dim sender As User = ms.Session.User
        Dim length As Integer = ms.DraftLength + If(ms.Forwarded Is Nothing, 0, ms.Forwarded.length)
        Dim failed As List(Of IMSendResultItem) = Deliver(pDestinations, Function()
                                                                              Dim h As New IMMsgHeader()
                                                                              h.msgId = "m" & m_pbx.NextId()
                                                                              h.from = sender.Number
                                                                              h.name = sender.Name
                                                                              h.date = DateTime.UtcNow
                                                                              h.length = length
                                                                              h.type = IMMsgType.VOICE
                                                                              h.unRead = True
                                                                              h.callable = True
                                                                              h.forwardable = True
                                                                              h.replyAllowed = True
                                                                              h.subject = pHeaders.subject
                                                                              h.priority = pHeaders.priority
                                                                              h.sensitivity = pHeaders.sensitivity
                                                                              Return h
                                                                          End Function)
        ms.HasDraft = False
        ms.Forwarded = Nothing
        SetState(ms, IMState.LOGGED)
        Dim result As IMSendResult = Answer(Of IMSendResult)(ms)
        If failed.Count > 0 Then result.destinations = failed.ToArray()
        Return result
    End Function

    ' Forwards a copy of the message as it is, new again, to the destinations.
    Public Function forwardNoHeader(ByVal pSvcSessionId As String, ByVal pMessageId As String, ByVal pDestinations() As IMDestination, ByVal pHeaders As IMSendHeaders) As IMForwardNoHeaderResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        Dim original As IMMsgHeader = Message(ms, pMessageId)
        Dim failed As List(Of IMSendResultItem) = Deliver(pDestinations, Function()
                                                                              Dim h As New IMMsgHeader()
                                                                              For Each f As FieldInfo In GetType(IMMsgHeader).GetFields()
                                                                                  f.SetValue(h, f.GetValue(original))
                                                                              Next
                                                                              h.msgId = "m" & m_pbx.NextId()
                                                                              h.unRead = True
                                                                              Return h
                                                                          End Function)
        Dim result As IMForwardNoHeaderResult = Answer(Of IMForwardNoHeaderResult)(ms)
        If failed.Count > 0 Then
            result.destinations = failed.ConvertAll(Function(f)
                                                        Dim item As New IMForwardNoHeaderResultItem()
                                                        item.key = f.key
                                                        item.cause = CType(CInt(f.cause), IMForwardNoHeaderResultCause)
                                                        Return item
                                                    End Function).ToArray()
        End If
        Return result
    End Function
End Class

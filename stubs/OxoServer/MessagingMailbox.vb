' Part of the stand-in of the PBX's XML API: the XmlMessaging operations on a mailbox: its
' sessions, settings and messages, and playing a message on the voice session. Each change of a
' session's state goes to it as e_MailBoxState; each change of a mailbox's messages goes to the
' mailbox's subscribed sessions as e_MailNotif.
Imports ValtaZa.MessagingService

Partial Public Class MessagingHandler
    Private Const SkipSeconds As Integer = 5
    Private ReadOnly m_mail As New Dictionary(Of String, MailSession)

    Private Shared Function Status(ByVal code As Integer, ByVal label As String) As AlcStatus
        Dim s As New AlcStatus()
        s.code = code
        s.label = label
        Return s
    End Function

    ' The mailbox session of that id, or Nothing.
    Private Function Find(ByVal sessionId As String) As MailSession
        Dim ms As MailSession = Nothing
        If sessionId IsNot Nothing Then m_mail.TryGetValue(sessionId, ms)
        Return ms
    End Function

    ' The mailbox session of that id; a fault when the PBX does not know it.
    Private Function Mail(ByVal sessionId As String) As MailSession
        Dim ms As MailSession = Find(sessionId)
        If ms Is Nothing Then Throw New ArgumentException("Unknown session")
        Return ms
    End Function

    Private Shared Sub Require(ByVal ms As MailSession, ByVal ParamArray states As IMState())
        If Array.IndexOf(states, ms.State) < 0 Then Throw New InvalidOperationException("Not allowed in state " & ms.State.ToString())
    End Sub

    Private Shared Function Message(ByVal ms As MailSession, ByVal msgId As String) As IMMsgHeader
        Dim h As IMMsgHeader = ms.Session.User.Messages.Find(Function(m) m.msgId = msgId)
        If h Is Nothing Then Throw New ArgumentException("Unknown message " & msgId)
        Return h
    End Function

    ' A command's answer: the session's state and the commands it allows now.
    Private Shared Function Answer(Of T As {IMResult, New})(ByVal ms As MailSession) As T
        Dim r As New T()
        r.state = ms.State
        r.commands = Commands(ms)
        Return r
    End Function

    Private Shared Function Commands(ByVal ms As MailSession) As IMCommands
        Dim s As IMState = ms.State
        Dim playing As Boolean = s = IMState.PLAY OrElse s = IMState.PLAY_PAUSED OrElse s = IMState.PLAYREC OrElse s = IMState.PLAYREC_PAUSED
        Dim c As New IMCommands()
        c.logout = True
        c.hangup = True
        c.play = s = IMState.LOGGED OrElse s = IMState.PLAY OrElse s = IMState.PLAY_PAUSED OrElse (ms.HasDraft AndAlso Not (s = IMState.RECORD OrElse s = IMState.REC_PAUSED))
        c.record = s = IMState.LOGGED
        c.forward = c.record
        c.callback = c.record
        c.forwardNoHeader = True
        c.pause = playing OrElse s = IMState.RECORD OrElse s = IMState.REC_PAUSED
        c.stop = s <> IMState.LOGGED
        c.fastforward = playing
        c.fastbackward = playing
        c.append = s = IMState.RECORD_IDLE
        c.send = ms.HasDraft
        c.cancel = ms.HasDraft
        c.getDraft = ms.HasDraft
        Return c
    End Function

    Private Sub SetState(ByVal ms As MailSession, ByVal state As IMState)
        If ms.State = state Then Return
        ms.State = state
        SendState(ms)
    End Sub

    Private Sub SendState(ByVal ms As MailSession)
        Dim e As New MailBoxStateEvent()
        e.sessionId = ms.Session.Id
        e.mailboxState = ms.State
        m_pbx.Send(ms.Session, SoapCodec.Messaging, "e_MailBoxState", e)
    End Sub

    ' Tells the mailbox's subscribed sessions how many messages are new.
    Private Sub MailChanged(ByVal user As User)
        m_pbx.Notify(user, "mail", SoapCodec.Messaging, "e_MailNotif", Function(s As PbxSession)
                                                                          Dim e As New MailNotifEvent()
                                                                          e.sessionId = s.Id
                                                                          e.nbVmail = user.NewMessages(IMMsgType.VOICE)
                                                                          e.nbFax = user.NewMessages(IMMsgType.FAX)
                                                                          e.nbText = user.NewMessages(IMMsgType.TEXT)
                                                                          Return e
                                                                      End Function)
    End Sub

    ' The mailbox is the user's, named by line number or login. A wrong password is answered
    ' with the UNLOGGED state and no session.
    Public Function login(ByVal pVoiceMailPassword As String, ByVal pPhoneNumber As String) As AlcSessionResult
        Dim user As User = m_pbx.Users.Find(Function(u) u.Number = pPhoneNumber OrElse u.Login = pPhoneNumber)
        If user Is Nothing Then Throw New ArgumentException("Bad mailbox")
        If user.VoiceMailPassword <> pVoiceMailPassword Then Return New AlcSessionResult()
        Dim ms As New MailSession()
        ms.Session = m_pbx.OpenSession(user, "mail")
        m_mail(ms.Session.Id) = ms
        Dim result As AlcSessionResult = Answer(Of AlcSessionResult)(ms)
        result.sessionId = ms.Session.Id
        Return result
    End Function

    Public Sub logout(ByVal pSvcSessionId As String)
        m_mail.Remove(pSvcSessionId)
        m_pbx.CloseSession(pSvcSessionId)
    End Sub

    ' The session joins the event channel and gets its state at once.
    Public Function subscribe(ByVal invoke As SubscribeInvoke) As AlcStatus
        Dim ms As MailSession = Find(invoke.sessionId)
        If ms Is Nothing Then Return Status(PhoneHandler.UnknownSession, "Unknown session")
        If Not m_pbx.Subscribe(ms.Session, invoke.subscribeId) Then Return Status(2, "Unknown subscription")
        SendState(ms)
        Return Status(0, "OK")
    End Function

    Public Function unsubscribe(ByVal pSvcSessionId As String) As AlcStatus
        Dim ms As MailSession = Find(pSvcSessionId)
        If ms Is Nothing Then Return Status(PhoneHandler.UnknownSession, "Unknown session")
        ms.Session.SubscribeId = -1
        Return Status(0, "OK")
    End Function

    Public Function getMailBox(ByVal sessionId As String) As GetMailBoxResult
        Dim result As New GetMailBoxResult()
        Dim ms As MailSession = Find(sessionId)
        If ms Is Nothing Then
            result.status = Status(PhoneHandler.UnknownSession, "Unknown session")
            result.mode = MailBoxMode.none
        Else
            result.status = Status(0, "OK")
            result.mbxNumber = CInt(ms.Session.User.Number)
            result.mode = ms.Session.User.MailBoxMode
        End If
        Return result
    End Function

    Public Function setMailBox(ByVal invoke As SetMailBoxInvoke) As AlcStatus
        Dim ms As MailSession = Find(invoke.sessionId)
        If ms Is Nothing Then Return Status(PhoneHandler.UnknownSession, "Unknown session")
        ms.Session.User.MailBoxMode = invoke.mode
        Return Status(0, "OK")
    End Function

    Public Function notifyVoiceMail(ByVal invoke As NotifyVoiceMail) As AlcStatus
        Dim ms As MailSession = Find(invoke.sessionId)
        If ms Is Nothing Then Return Status(PhoneHandler.UnknownSession, "Unknown session")
        ms.Session.User.NotifyAddress = invoke.eMailAddress
        ms.Session.User.NotifyOptions = invoke.options
        Return Status(0, "OK")
    End Function

    ' Ends the voice session: what it played or recorded is dropped.
    Public Function hangup(ByVal pSvcSessionId As String) As IMResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        ms.HasDraft = False
        ms.Forwarded = Nothing
        SetState(ms, IMState.LOGGED)
        Return Answer(Of IMResult)(ms)
    End Function

    ' The messages of the types loaded (all by default), from pIndex on.
    Public Function getMessages(ByVal pSvcSessionId As String, ByVal pIndex As Integer, ByVal pNbItems As Integer) As IMMsgHeader()
        Dim ms As MailSession = Mail(pSvcSessionId)
        Dim list As List(Of IMMsgHeader) = ms.Session.User.Messages.FindAll(Function(m) ms.Filter Is Nothing OrElse Array.IndexOf(ms.Filter, m.type) >= 0)
        pIndex = Math.Min(pIndex, list.Count)
        Return list.GetRange(pIndex, Math.Min(pNbItems, list.Count - pIndex)).ToArray()
    End Function

    Public Sub deleteMessages(ByVal pSvcSessionId As String, ByVal pMessageIdList() As String)
        Dim user As User = Mail(pSvcSessionId).Session.User
        If user.Messages.RemoveAll(Function(m) Array.IndexOf(pMessageIdList, m.msgId) >= 0) > 0 Then MailChanged(user)
    End Sub

    Public Function modifyVoiceMail(ByVal invoke As ModifyVoiceMail) As AlcStatus
        Dim ms As MailSession = Find(invoke.sessionId)
        If ms Is Nothing Then Return Status(PhoneHandler.UnknownSession, "Unknown session")
        Dim h As IMMsgHeader = ms.Session.User.Messages.Find(Function(m) m.msgId = invoke.itemId)
        If h Is Nothing Then Return Status(2, "Unknown message")
        Dim unRead As Boolean = invoke.newState = ChangeVoiceMailState.[new]
        If h.unRead <> unRead Then
            h.unRead = unRead
            MailChanged(ms.Session.User)
        End If
        Return Status(0, "OK")
    End Function

    Public Function getMessageUrl(ByVal pSvcSessionId As String, ByVal pMessageId As String) As String()
        Dim ms As MailSession = Mail(pSvcSessionId)
        Return New String() {m_pbx.Address & "/voicemail/" & ms.Session.User.Login & "/" & Message(ms, pMessageId).msgId & ".wav"}
    End Function

    ' Plays a message on the voice session (and marks it read), or the recording when the
    ' message id is empty.
    Public Function play(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal pOffset As String) As IMPlayResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        If String.IsNullOrEmpty(pMessageId) Then
            If Not ms.HasDraft Then Throw New InvalidOperationException("No recording")
            Require(ms, IMState.RECORD_IDLE, IMState.PLAYREC, IMState.PLAYREC_PAUSED)
            ms.Playing = Nothing
            SetState(ms, IMState.PLAYREC)
        Else
            Require(ms, IMState.LOGGED, IMState.PLAY, IMState.PLAY_PAUSED)
            ms.Playing = Message(ms, pMessageId)
            If ms.Playing.unRead Then
                ms.Playing.unRead = False
                MailChanged(ms.Session.User)
            End If
            SetState(ms, IMState.PLAY)
        End If
        ' In this stub play only changes the session's state: no audio reaches a phone,
        ' pPhoneNumber and pOffset are ignored, and the position stays 0 until fastforward or
        ' fastbackward moves it. The PBX plays the message on the voice session, where the
        ' position advances as it plays.
        ms.Position = 0
        Dim result As IMPlayResult = Answer(Of IMPlayResult)(ms)
        result.position = ms.Position
        Return result
    End Function

    ' Pausing again resumes.
    Public Function pause(ByVal pSvcSessionId As String) As IMPauseResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        Select Case ms.State
            Case IMState.PLAY : SetState(ms, IMState.PLAY_PAUSED)
            Case IMState.PLAY_PAUSED : SetState(ms, IMState.PLAY)
            Case IMState.PLAYREC : SetState(ms, IMState.PLAYREC_PAUSED)
            Case IMState.PLAYREC_PAUSED : SetState(ms, IMState.PLAYREC)
            Case IMState.RECORD
                EndRecording(ms)
                SetState(ms, IMState.REC_PAUSED)
            Case IMState.REC_PAUSED : StartRecording(ms)
            Case Else : Throw New InvalidOperationException("Nothing to pause")
        End Select
        Dim result As IMPauseResult = Answer(Of IMPauseResult)(ms)
        result.position = ms.Position
        Return result
    End Function

    ' Moves the playing position by some seconds, within what is played.
    Private Function Skip(ByVal pSvcSessionId As String, ByVal seconds As Integer) As MailSession
        Dim ms As MailSession = Mail(pSvcSessionId)
        Require(ms, IMState.PLAY, IMState.PLAY_PAUSED, IMState.PLAYREC, IMState.PLAYREC_PAUSED)
        Dim length As Integer = If(ms.Playing Is Nothing, ms.DraftLength, ms.Playing.length)
        ms.Position = Math.Max(0, Math.Min(length, ms.Position + seconds))
        Return ms
    End Function

    Public Function fastforward(ByVal pSvcSessionId As String) As IMFastForwardResult
        Dim ms As MailSession = Skip(pSvcSessionId, SkipSeconds)
        Dim result As IMFastForwardResult = Answer(Of IMFastForwardResult)(ms)
        result.position = ms.Position
        Return result
    End Function

    Public Function fastbackward(ByVal pSvcSessionId As String) As IMFastBackwardResult
        Dim ms As MailSession = Skip(pSvcSessionId, -SkipSeconds)
        Dim result As IMFastBackwardResult = Answer(Of IMFastBackwardResult)(ms)
        result.position = ms.Position
        Return result
    End Function

    ' Stops playing, calling back or recording; a recording is kept.
    Public Function [stop](ByVal pSvcSessionId As String) As IMResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        EndRecording(ms)
        SetState(ms, If(ms.HasDraft, IMState.RECORD_IDLE, IMState.LOGGED))
        Return Answer(Of IMResult)(ms)
    End Function

    ' Calls the message's sender back from the voice session.
    Public Function callback(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal pBlocking As Boolean) As IMResult
        Dim ms As MailSession = Mail(pSvcSessionId)
        Require(ms, IMState.LOGGED)
        If Not Message(ms, pMessageId).callable Then Throw New InvalidOperationException("Message not callable")
        ' In this stub callback only moves the session to CALLBACK: no call to the message's
        ' sender is placed, and pPhoneNumber and pBlocking are ignored. The PBX calls the sender
        ' back from the voice session.
        SetState(ms, IMState.CALLBACK)
        Return Answer(Of IMResult)(ms)
    End Function
End Class

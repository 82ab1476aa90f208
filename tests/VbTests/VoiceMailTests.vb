Imports System.Linq
Imports ValtaZa
Imports ValtaZa.MessagingService
Imports State = ValtaZa.MessagesManager.aocMessageItemState

Public Class VoiceMailTests

    ' Gives every user the mailbox of the stand-in's data file again.
    Private Shared Sub ResetMailboxes()
        ' Reloads every mailbox from the same users.xml the server was started with, so messages
        ' that earlier tests deleted or sent don't change the a1..a3 lists and counts asserted
        ' here.
        TestPbx.Server.Pbx.OpenMailboxes(TestPbx.Server.Pbx.Address, IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "users.xml"))
    End Sub

    ' Records each state the messages manager reports.
    Private Shared Function States(ByVal mm As MessagesManager) As List(Of State)
        Dim list As New List(Of State)
        ' The lock guards the list against adds from whichever thread raises StateChanged; the
        ' list keeps growing for as long as the manager lives, so later counts include every
        ' transition since this call.
        AddHandler mm.StateChanged, Sub(ByRef s As State)
                                        SyncLock list
                                            list.Add(s)
                                        End SyncLock
                                    End Sub
        Return list
    End Function

    ' A monitored line logged in to its own mailbox; the states its messages manager reports
    ' are recorded in states.
    Private Shared Function MailboxLine(ByVal login As String, ByVal password As String, ByVal vmPassword As String, Optional ByRef states As List(Of State) = Nothing) As ExtensionItem
        Dim ext As ExtensionItem = TestPbx.Line(login, password)
        MonitoringTests.Monitored(ext)
        ' Attached before Login so that the Logged state of this very login is captured.
        Dim list As List(Of State) = VoiceMailTests.States(ext.MessagesManager)
        ' The local list exists because a ByRef parameter cannot be used inside the lambda below;
        ' assigning it here hands the same live list back to the caller.
        states = list
        ' Login comes after monitoring: a mailbox logged in before its line is monitored gets
        ' logged in again with a new session, as the last login test shows.
        ext.MessagesManager.Login(vmPassword, login)
        Assert.True(TestPbx.WaitFor(Function() list.Contains(State.Logged)))
        Return ext
    End Function

    ' Records the list's events as "Added <id>", "Modified <id>", "Deleted <id>" and
    ' "Unread <id>=<status>".
    Private Shared Function Recorded(ByVal items As MailBoxItems) As List(Of String)
        Dim events As New List(Of String)
        Dim record As Action(Of String) = Sub(text As String)
                                              SyncLock events
                                                  events.Add(text)
                                              End SyncLock
                                          End Sub
        ' Each text records the MsgId at the time of the event; the Boolean in the
        ' ReadStatusChanged text renders as True or False, e.g. "Unread a1=False".
        AddHandler items.Added, Sub(ByRef m As MailBoxItem) record("Added " & m.MsgId)
        AddHandler items.Modified, Sub(ByRef m As MailBoxItem) record("Modified " & m.MsgId)
        AddHandler items.Deleted, Sub(id As String) record("Deleted " & id)
        AddHandler items.ReadStatusChanged, Sub(ByRef m As MailBoxItem, unRead As Boolean) record("Unread " & m.MsgId & "=" & unRead)
        Return events
    End Function

    ''' <summary>
    ''' Addresses only a mailbox number; Send and ForwardNoHeader later fill its Result.
    ''' </summary>
    Private Shared Function Destination(ByVal mailboxNumber As String) As RecordDestination
        Dim d As New RecordDestination()
        d.MailboxNumber = mailboxNumber
        Return d
    End Function

    Private Shared Function MessageIds(ByVal login As String) As String()
        ' Reads the ids the server holds, in stored order, so tests can check the mailbox itself
        ' rather than the client's list.
        Return TestPbx.Server.Pbx.UserByLogin(login).Messages.ConvertAll(Function(m) m.msgId).ToArray()
    End Function

    <Fact>
    Public Sub MailboxLogsInKeepsItsSettingsHangsUpAndLogsOut()
        Dim ext As ExtensionItem = TestPbx.Line("alice", "1111")
        MonitoringTests.Monitored(ext)
        ' The voicemail number comes from the user profile, which a monitored, logged-in line has.
        Assert.Equal("500", ext.VMNumber)
        ' A line not logged in has no user profile, and so no number yet
        Assert.True(String.IsNullOrEmpty(New ExtensionItem().VMNumber))
        Dim mm As MessagesManager = ext.MessagesManager
        Dim states As List(Of State) = VoiceMailTests.States(mm)
        mm.Login("1515", "alice")
        Assert.True(TestPbx.WaitFor(Function() states.Contains(State.Logged)))

        Dim number As Integer
        Dim mode As MessagesManager.lanralinMailBoxMode
        ' A code of 0 means success; the getMailBox below reads back the same mode and Alice's
        ' mailbox number 100.
        Assert.Equal(0, mm.setMailBox(MessagesManager.lanralinMailBoxMode.Guest).code)
        Assert.Equal(0, mm.getMailBox(number, mode).code)
        Assert.Equal(100, number)
        Assert.Equal(MessagesManager.lanralinMailBoxMode.Guest, mode)

        Dim options As New NotifyOptions()
        ' Notify and url are set through this view of options, and attachment is left unset; the
        ' server-side check below expects exactly that combination.
        Dim flags As NotifyVoiceMailOptions = options
        flags.notify = True
        flags.url = True
        Assert.Equal(0, mm.NotifyVoiceMail("alice@example.org", options).code)
        Dim alice As OxoServer.User = TestPbx.Server.Pbx.UserByLogin("alice")
        Assert.Equal("alice@example.org", alice.NotifyAddress)
        Assert.True(alice.NotifyOptions.notify AndAlso alice.NotifyOptions.url AndAlso Not alice.NotifyOptions.attachment)

        Dim item As RecordItem = Nothing
        Assert.Equal(State.Record, mm.Record(item))
        Assert.Equal(State.Logged, mm.Hangup())
        ' Returned states can come before their events, so the test waits for all three: Logged
        ' from the login, Record, then Logged from Hangup.
        Assert.True(TestPbx.WaitFor(Function() states.Count = 3))
        Assert.Equal(New State() {State.Logged, State.Record, State.Logged}, states.ToArray())

        ' Kept before Logout, which clears the client's id to "" and removes the session from the
        ' server.
        Dim sessionId As String = mm.Session.VMSessionID
        mm.Logout()
        Assert.Null(TestPbx.Server.Pbx.Session(sessionId))
        Assert.Equal("", mm.Session.VMSessionID)
        ext.MonitorStop()
    End Sub

    <Fact>
    Public Sub MailboxItemsListTheMessagesPlayThemAndFollowANewMessage()
        ResetMailboxes()
        Dim alice As ExtensionItem = MailboxLine("alice", "1111", "1515")
        Dim items As MailBoxItems = alice.MessagesManager.MailBoxItems
        Dim events As List(Of String) = Recorded(items)
        items.UpdateMailBoxItemList()
        ' Recorded was attached before the update, so the initial load shows up as one Added per
        ' message, in server order.
        Assert.Equal(New String() {"Added a1", "Added a2", "Added a3"}, events.ToArray())
        Dim a1 As MailBoxItem = items.Item("a1")
        Assert.Same(a1, items.ItemFromMsgId("a1"))
        ' Positional lookup is one-based here: index 3 is the third and last message, a3.
        Assert.Same(items.Item(3), items.ItemFromMsgId("a3"))
        Assert.Equal("Bob", a1.Caller)
        Assert.Equal("101", a1.CallerNb)
        Assert.True(a1.UnRead)
        Assert.Equal(12, a1.Duration)
        Assert.Equal(MailBoxItem.aocMessageType.Fax, items.Item("a3").Type)

        Dim position As Integer = 1
        ' Play starts at the beginning whatever the position was, turning 1 into 0; Fastforward
        ' from 1 gives 5, and after a pause Fastbackward brings it back to 0.
        Assert.Equal(State.Play, a1.Play(position))
        Assert.Equal(0, position)
        position = 1
        Assert.Equal(State.Play, a1.Fastforward(position))
        Assert.Equal(5, position)
        Assert.Equal(State.PlayPaused, a1.Pause(position))
        Assert.Equal(State.PlayPaused, a1.Fastbackward(position))
        Assert.Equal(0, position)
        Assert.Equal(State.Logged, a1.Stop())
        Assert.Equal(State.Callback, a1.Callback())
        Assert.Equal(State.Logged, a1.Stop())
        Dim intro As RecordItem = Nothing
        ' Forward begins recording an introduction; cancelling it returns to Logged without
        ' sending anything.
        Assert.Equal(State.Record, a1.Forward(intro))
        Assert.Equal(State.Logged, intro.Cancel())
        ' The URL is the server address followed by /voicemail/<login>/<id>.wav.
        Assert.Equal(TestPbx.Server.Pbx.Address & "/voicemail/alice/a1.wav", a1.GetUrl())
        Assert.StartsWith("http://127.0.0.1:" & TestPbx.Port & "/", a1.Urls(0))

        Dim toBob As RecordDestination = Destination("101")
        Assert.Equal(State.Logged, items.Item("a2").ForwardNoHeader(New RecordDestination() {toBob}))
        Assert.Equal(MailBoxItem.lanralinForwardResultCause.Ok, toBob.Result)
        Dim copy As IMMsgHeader = TestPbx.Server.Pbx.UserByLogin("bob").Messages.Last()
        ' Forwarding without a header keeps a2's original sender as from rather than Alice's
        ' number, and the copy arrives unread.
        Assert.Equal("0299887766", copy.from)
        Assert.True(copy.unRead)

        ' Bob leaves Alice a message: its notification brings it into her list.
        Dim bobStates As List(Of State) = Nothing
        Dim bob As ExtensionItem = MailboxLine("bob", "2222", "2525", bobStates)
        Dim message As RecordItem = Nothing
        bob.MessagesManager.Record(message)
        message.Send(New RecordDestination() {Destination("100")})
        ' The id is read right after Send, so the server has stored the message by then; Alice's
        ' list learns of it only through a later notification, hence the wait.
        Dim newId As String = MessageIds("alice").Last()
        ' Bob's three states are Logged, Record, and Logged again after sending.
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Added " & newId) AndAlso bobStates.Count = 3))
        Assert.Equal("Bob", items.Item(newId).Caller)
        ' Three messages from the data file plus Bob's new one.
        Assert.Equal(4, items.Count)
        bob.MonitorStop()
        alice.MonitorStop()
    End Sub

    <Fact>
    Public Sub ReadStatusChangesReachTheMailboxAndComeBackAsEvents()
        ResetMailboxes()
        Dim states As List(Of State) = Nothing
        Dim alice As ExtensionItem = MailboxLine("alice", "1111", "1515", states)
        Dim items As MailBoxItems = alice.MessagesManager.MailBoxItems
        items.UpdateMailBoxItemList()
        ' Attached after the update, so no Added events are in this list.
        Dim events As List(Of String) = Recorded(items)
        Dim a1 As MailBoxItem = items.Item("a1")
        Dim stored As IMMsgHeader = TestPbx.Server.Pbx.UserByLogin("alice").Messages(0)

        Assert.Equal(0, a1.ChangeReadStatus(False).code)
        ' The server copy changes as soon as the call returns, while the client's Unread and
        ' Modified events follow asynchronously.
        Assert.False(stored.unRead)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Unread a1=False") AndAlso events.Contains("Modified a1")))
        Assert.False(a1.UnRead)
        Assert.Equal(0, a1.ChangeReadStatus(True).code)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Unread a1=True")))
        Assert.True(a1.UnRead)

        ' Playing a message marks it read.
        items.Item("a3").Play()
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Unread a3=False") AndAlso states.Contains(State.Play)))

        ' A message the mailbox no longer holds.
        TestPbx.Server.Pbx.UserByLogin("alice").Messages.RemoveAll(Function(m) m.msgId = "a2")
        ' A message missing from the mailbox makes the call return code 2 instead of 0.
        Assert.Equal(2, items.Item("a2").ChangeReadStatus(False).code)
        alice.MonitorStop()
    End Sub

    <Fact>
    Public Sub DeletedMessagesLeaveTheMailboxAndThenTheListByItsNotification()
        ResetMailboxes()
        Dim alice As ExtensionItem = MailboxLine("alice", "1111", "1515")
        Dim items As MailBoxItems = alice.MessagesManager.MailBoxItems
        items.UpdateMailBoxItemList()
        Dim events As List(Of String) = Recorded(items)

        items.DeleteMessage("a2")
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Deleted a2")))
        ' The client drops the item once its Deleted event arrives.
        Assert.Null(items.ItemFromMsgId("a2"))
        Assert.Equal(New String() {"a1", "a3"}, MessageIds("alice"))

        ' An unknown id in the batch does not stop a3 from being deleted.
        items.DeleteMessages(New String() {"a3", "unknown"})
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Deleted a3")))
        Assert.Equal(New String() {"a1"}, MessageIds("alice"))

        items.DeleteAllMessages()
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Deleted a1")))
        Assert.Equal(0, items.Count)
        Assert.Empty(MessageIds("alice"))
        alice.MonitorStop()
    End Sub

    <Fact>
    Public Sub RecordingIsPausedPlayedAppendedAndSentOrCancelled()
        ResetMailboxes()
        Dim states As List(Of State) = Nothing
        Dim carol As ExtensionItem = MailboxLine("carol", "3333", "3535", states)
        Dim mm As MessagesManager = carol.MessagesManager
        Dim rec As RecordItem = Nothing
        Assert.Equal(State.Record, mm.Record(rec))
        Threading.Thread.Sleep(1000)
        ' Pause toggles: the first call pauses the recording and the second resumes it.
        Assert.Equal(State.RecordPaused, rec.Pause())
        Assert.Equal(State.Record, rec.Pause())
        Assert.Equal(State.RecordIdle, rec.Stop())
        Dim position As Integer = 1
        Assert.Equal(State.PlayRecord, rec.Play(position))
        Assert.Equal(0, position)
        ' Moved on the session itself, not through the RecordItem, so that the pause below reports
        ' a position other than 0.
        mm.Session.fastforward()
        Assert.Equal(State.PlayRecordPaused, rec.Pause(position))
        Assert.NotEqual(0, position)
        Assert.Equal(State.RecordIdle, rec.Stop())
        ' Append resumes recording onto the same draft; there is still one draft URL, named after
        ' the voicemail session id.
        Assert.Equal(State.Record, rec.Append())
        Assert.Equal(New String() {TestPbx.Server.Pbx.Address & "/voicemail/carol/draft-" & mm.Session.VMSessionID & ".wav"}, rec.DraftUrls)
        Assert.Equal(State.RecordIdle, rec.Stop())

        ' The subject set on the header before Send is the one the delivered message carries.
        rec.MsgHeader.subject = "Meeting"
        Dim toAlice As RecordDestination = Destination("100")
        Assert.Equal(State.Logged, rec.Send(New RecordDestination() {toAlice}))
        Assert.Equal(MailBoxItem.lanralinForwardResultCause.Ok, toAlice.Result)
        Dim sent As IMMsgHeader = TestPbx.Server.Pbx.UserByLogin("alice").Messages.Last()
        ' A recorded message carries the sender's own number, 102, unlike the forwarded copy
        ' above.
        Assert.Equal("102", sent.from)
        Assert.Equal("Meeting", sent.subject)

        Assert.Equal(State.Record, mm.Record(rec))
        Assert.Equal(State.Logged, rec.Cancel())
        ' Cancel discards the draft, so no URLs remain and Alice still has four messages: three
        ' from the data plus the one sent.
        Assert.Null(rec.DraftUrls)
        Assert.Equal(4, MessageIds("alice").Length)
        ' The 13 states run: login, record, pause, resume, stop, play, pause, stop, append, stop,
        ' send, record, cancel.
        Assert.True(TestPbx.WaitFor(Function() states.Count = 13))
        Assert.Equal(New State() {State.Logged, State.Record, State.RecordPaused, State.Record, State.RecordIdle, State.PlayRecord, State.PlayRecordPaused,
                                  State.RecordIdle, State.Record, State.RecordIdle, State.Logged, State.Record, State.Logged}, states.ToArray())
        carol.MonitorStop()
    End Sub

    <Fact>
    Public Sub SendAndForwardGiveEachDestinationItsResult()
        ResetMailboxes()
        Dim states As List(Of State) = Nothing
        Dim carol As ExtensionItem = MailboxLine("carol", "3333", "3535", states)
        Dim rec As RecordItem = Nothing
        carol.MessagesManager.Record(rec)
        Dim email As New RecordDestination()
        email.EmailAddress = "bob@example.org"
        ' Includes an empty entry, an unknown mailbox and an e-mail address; each non-empty
        ' destination gets its own cause, while the send as a whole still ends in Logged.
        Dim destinations() As RecordDestination = {Destination("101"), Nothing, Destination("999"), email}
        Assert.Equal(State.Logged, rec.Send(destinations))
        Assert.Equal(MailBoxItem.lanralinForwardResultCause.Ok, destinations(0).Result)
        Assert.Equal(MailBoxItem.lanralinForwardResultCause.Unknown, destinations(2).Result)
        Assert.Equal(MailBoxItem.lanralinForwardResultCause.SMTP, destinations(3).Result)
        ' The send added exactly one message to Bob: only the first destination reached a mailbox.
        Assert.Equal(2, MessageIds("bob").Length)

        ' Forwarding as it is gives the same causes.
        Dim items As MailBoxItems = carol.MessagesManager.MailBoxItems
        ' c1, the message just sent to Carol's own number, is only in the client's list after this
        ' update.
        items.UpdateMailBoxItemList()
        destinations = New RecordDestination() {Destination("999"), Destination("100")}
        Assert.Equal(State.Logged, items.Item("c1").ForwardNoHeader(destinations))
        Assert.Equal(MailBoxItem.lanralinForwardResultCause.Unknown, destinations(0).Result)
        Assert.Equal(MailBoxItem.lanralinForwardResultCause.Ok, destinations(1).Result)
        Assert.Equal(4, MessageIds("alice").Length)
        ' Three states: Logged, Record, then Logged after sending; the forward adds no further
        ' change.
        Assert.True(TestPbx.WaitFor(Function() states.Count = 3))
        carol.MonitorStop()
    End Sub

    <Fact>
    Public Sub MailboxLogsInAgainWhenPhoneEventsAreSubscribedOnlyAfterALoginThatWorked()
        ' Logged in by line number, which starts no event channel: the session is not subscribed.
        Dim bob As ExtensionItem = TestPbx.Line("bob", "2222")
        Dim mm As MessagesManager = bob.MessagesManager
        Dim states As List(Of State) = VoiceMailTests.States(mm)
        ' Logging in by line number before monitoring gives a session with no event subscription,
        ' shown by SubscribeId -1.
        Assert.True(mm.Login("2525", "101"))
        Dim first As String = mm.Session.VMSessionID
        Assert.Equal(-1L, TestPbx.Server.Pbx.Session(first).SubscribeId)
        ' Once monitoring subscribes to phone events, the mailbox is logged in again under a new
        ' session id and the first session is gone from the server.
        MonitoringTests.Monitored(bob)
        Assert.True(TestPbx.WaitFor(Function() states.Contains(State.Logged)))
        Dim second As String = mm.Session.VMSessionID
        Assert.Null(TestPbx.Server.Pbx.Session(first))
        Assert.NotEqual(-1L, TestPbx.Server.Pbx.Session(second).SubscribeId)

        ' A wrong password fails; the mailbox is not logged in again even when the stored
        ' password has become right.
        Dim carol As ExtensionItem = TestPbx.Line("carol", "3333")
        Dim failed As MessagesManager = carol.MessagesManager
        ' A failed login keeps no session id, and recording then reports Unlogged.
        Assert.False(failed.Login("0000", "102"))
        Assert.Equal("", failed.Session.VMSessionID)
        Dim rec As RecordItem = Nothing
        Assert.Equal(State.Unlogged, failed.Record(rec))
        Dim subscribed As Boolean
        AddHandler failed.Session.PhoneEventSubscribed, Sub() subscribed = True
        Dim user As OxoServer.User = TestPbx.Server.Pbx.UserByLogin("carol")
        ' Changing the stored password to the one that failed shows that subscribing does not
        ' retry the failed login; Finally restores it so later tests can log Carol in with 3535.
        user.VoiceMailPassword = "0000"
        Try
            carol.Monitor(ExtensionItem.aocMonitorModes.DiallerInSysTray)
            Assert.True(TestPbx.WaitFor(Function() subscribed))
            Assert.Equal("", failed.Session.VMSessionID)
        Finally
            user.VoiceMailPassword = "3535"
        End Try
        carol.MonitorStop()

        ' Nor is a mailbox that was logged out.
        mm.Logout()
        bob.MonitorStop()
        subscribed = False
        AddHandler mm.Session.PhoneEventSubscribed, Sub() subscribed = True
        bob.Monitor(ExtensionItem.aocMonitorModes.DiallerInSysTray)
        Assert.True(TestPbx.WaitFor(Function() subscribed))
        Assert.Equal("", mm.Session.VMSessionID)
        bob.MonitorStop()
    End Sub

    <Fact>
    Public Sub MessagingExtras()
        ResetMailboxes()
        ' Uses the messaging service directly, without an ExtensionItem, logging in to mailbox
        ' 100, which is Alice's.
        Dim xs As New XMLServices()
        xs.Hostname = "127.0.0.1"
        xs.Port = TestPbx.Port
        xs.PortType = 0
        Assert.True(xs.MessagingLogin("1515", "100"))
        Dim capabilities As IMCapabilities = xs.getCapabilities()
        Assert.True(capabilities.record AndAlso capabilities.sendByMailboxNumber)
        Assert.False(capabilities.sendByEmail)
        Dim counters As IMMsgCounters = xs.getCounters()
        ' From the data file: a1 and a2 are voice messages, one of them new, and a3 is a new fax.
        Assert.Equal(New Integer() {2, 1, 1, 1}, New Integer() {counters.totalVoice, counters.newVoice, counters.totalFax, counters.newFax})
        Dim status As IMResult = xs.getStatus()
        Assert.Equal(IMState.LOGGED, status.state)
        Assert.True(status.commands.record)
        Assert.False(status.commands.send)

        ' Loading only faxes makes the counters report no voice messages, and the single message
        ' listed is a3.
        counters = xs.loadMessages(New IMMsgType() {IMMsgType.FAX})
        Assert.Equal(New Integer() {0, 1}, New Integer() {counters.totalVoice, counters.totalFax})
        Assert.Equal("a3", xs.getMessages(0, 10).Single().msgId)

        ' Deleting everything empties the server mailbox itself, not just the counters.
        xs.deleteAllMessages()
        Assert.Equal(0, xs.getCounters().totalVoice)
        Assert.Empty(MessageIds("alice"))
        xs.MessagingLogout()
    End Sub

End Class

Imports System.Linq
Imports ValtaZa
Imports ValtaZa.PhoneService

' The PBX's services that a client application calls on its own XMLServices.
Public Class ServiceTests

    ' An XMLServices on the stand-in, set up as ExtensionItem sets up its own.
    Private Shared Function NewClient(ByVal login As String, ByVal password As String) As XMLServices
        ' TestPbx.Server is read only for its side effect, before the client is pointed at
        ' TestPbx.Port. The value itself is never used.
        Dim unused As Object = TestPbx.Server
        Dim client As New XMLServices()
        client.Hostname = "127.0.0.1"
        client.Port = TestPbx.Port
        client.PortType = 0
        ' Requests and events go to the same port.
        client.EvtPort = TestPbx.Port
        client.UserLogin = login
        client.Password = password
        Return client
    End Function

    ''' <summary>
    ''' Logs in and fails the test at once if the login is refused. Tests that expect a refusal call
    ''' NewClient and Login themselves.
    ''' </summary>
    Private Shared Function Client(ByVal login As String, ByVal password As String) As XMLServices
        Dim c As XMLServices = NewClient(login, password)
        Assert.True(c.Login())
        Return c
    End Function

    ' Starts the client's event channel and waits until its phone session is subscribed.
    Private Shared Sub Subscribe(ByVal c As XMLServices)
        Dim subscribed As Boolean = False
        ' The handler is attached before PhoneEventSubscription is called, so a quick
        ' PhoneEventSubscribed cannot be missed. The flag is then polled through WaitFor.
        AddHandler c.PhoneEventSubscribed, Sub() subscribed = True
        c.PhoneEventSubscription()
        Assert.True(TestPbx.WaitFor(Function() subscribed))
    End Sub

    ' A call of that party on the user's line, put there by the PBX's other side.
    Private Shared Function PlaceCall(ByVal login As String, ByVal party As String, ByVal state As CallState) As OxoServer.PbxCall
        Dim pbx As OxoServer.Pbx = TestPbx.Server.Pbx
        ' The call list is changed and OnLineChanged is raised under one lock on the PBX. Anything
        ' else that locks the PBX never sees the new call before its notification.
        SyncLock pbx
            Dim c As New OxoServer.PbxCall()
            ' NextId gives each call its own reference. The call object is returned so ChangeCall
            ' and EndCall can act on the same instance later.
            c.Ref = pbx.NextId()
            c.Party = party
            c.State = state
            c.Incoming = True
            c.Internal = True
            pbx.UserByLogin(login).Calls.Add(c)
            pbx.OnLineChanged(pbx.UserByLogin(login))
            Return c
        End SyncLock
    End Function

    Private Shared Sub ChangeCall(ByVal login As String, ByVal c As OxoServer.PbxCall, ByVal state As CallState)
        Dim pbx As OxoServer.Pbx = TestPbx.Server.Pbx
        SyncLock pbx
            ' Only the state changes. The call stays in the line's list, and OnLineChanged reports
            ' the new state.
            c.State = state
            pbx.OnLineChanged(pbx.UserByLogin(login))
        End SyncLock
    End Sub

    Private Shared Sub EndCall(ByVal login As String, ByVal c As OxoServer.PbxCall)
        Dim pbx As OxoServer.Pbx = TestPbx.Server.Pbx
        SyncLock pbx
            ' Removing the call from the list is what ends it. The call-log test relies on this to
            ' produce logged calls.
            pbx.UserByLogin(login).Calls.Remove(c)
            pbx.OnLineChanged(pbx.UserByLogin(login))
        End SyncLock
    End Sub

    <Fact>
    Public Sub CapabilitiesDeviceAndNomadicStateAreTheLines()
        Dim c As XMLServices = Client("alice", "1111")
        Dim phone As AlcPhoneCapabilities = c.getPhoneCapabilities()
        Assert.Equal(0, phone.status.code)
        ' All capability flags asserted True must hold together, so the first one missing fails
        ' the assert.
        Assert.True(phone.events AndAlso phone.nomadic AndAlso phone.callRecord AndAlso phone.callLog AndAlso phone.repertory)
        Dim telephony As AlcTelephonyCapabilities = c.getTelephonyCapabilities()
        Assert.Equal(0, telephony.status.code)
        Assert.True(telephony.getDeviceStatus)
        Assert.False(telephony.makePrivateCall)
        Dim programming As AlcPhoneSetProgrammingCapabilities = c.getPhoneSetProgrammingCapabilities()
        Assert.True(programming.doNotDisturb AndAlso programming.immediateForward AndAlso programming.sdk AndAlso programming.secretCodeModification)
        Assert.False(programming.overflowOnBusy)
        Assert.Equal(0, c.getDeviceStatus().status.code)

        ' privatePhone with a home number is stored and read back by getNomadicState. After
        ' nomadLogout the state returns to local.
        Dim nomad As New NomadLogin()
        nomad.mode = NomadMode.privatePhone
        nomad.homeNumber = "0601020304"
        Assert.Equal(0, c.nomadLogin(nomad).code)
        Dim state As NomadicStateResult = c.getNomadicState()
        Assert.Equal(NomadMode.privatePhone, state.state)
        Assert.Equal("0601020304", state.homeNumber)
        Assert.Equal(0, c.nomadLogout().code)
        Assert.Equal(NomadMode.local, c.getNomadicState().state)

        ' A session the PBX no longer knows: a status where the answer has one, else Nothing.
        TestPbx.Server.Pbx.CloseSession(c.SessionID)
        ' Both answers carry the status 55 for the closed session.
        ' getPhoneSetProgrammingCapabilities returns Nothing instead.
        Assert.Equal(55, c.getDeviceStatus().status.code)
        Assert.Equal(55, c.getNomadicState().status.code)
        Assert.Null(c.getPhoneSetProgrammingCapabilities())
    End Sub

    <Fact>
    Public Sub PersonalAttendantIsKeptAndSwitched()
        Dim c As XMLServices = Client("bob", "2222")
        Dim attendant As New SetPersonalAttendant()
        attendant.internalNumber = "102"
        attendant.externalNumber = "0123456789"
        attendant.mobileNumber = "0611223344"
        attendant.operator = True
        ' Setting stores the numbers and activating switches the state on. Cancelling switches
        ' only the state off, so internalNumber is still "102" afterwards.
        Assert.Equal(0, c.setPersonalAttendant(attendant).code)
        Assert.Equal(0, c.activatePersonalAttendant().code)
        Dim got As PersonalAttendantResult = c.getPersonalAttendant()
        Assert.True(got.personalAttendantState)
        Assert.Equal({"102", "0123456789", "0611223344"}, {got.internalNumber, got.externalNumber, got.mobileNumber})
        Assert.True(got.operator)
        Assert.Equal(0, c.cancelPersonalAttendant().code)
        got = c.getPersonalAttendant()
        Assert.False(got.personalAttendantState)
        Assert.Equal("102", got.internalNumber)
        c.Logout()
    End Sub

    <Fact>
    Public Sub DynamicRoutingIsKeptAndCancelled()
        Dim c As XMLServices = Client("bob", "2222")
        Dim routing As New ActivateDynamicRoutingInvoke()
        routing.number = "102"
        routing.delay = 15
        ' toVM on the request comes back as vmail on the result, together with the number and the
        ' delay.
        routing.toVM = True
        Assert.Equal(0, c.activateDynamicRouting(routing).code)
        Dim got As DynamicRoutingResult = c.getDynamicRouting()
        Assert.True(got.dynamicRoutingState)
        Assert.Equal("102", got.number)
        Assert.Equal(15, got.delay)
        Assert.True(got.vmail)
        Assert.Equal(0, c.cancelDynamicRouting().code)
        Assert.False(c.getDynamicRouting().dynamicRoutingState)
        c.Logout()
    End Sub

    <Fact>
    Public Sub DoNotDisturbAndForwardByCommandChangeTheStaticStateAndTellIt()
        Dim c As XMLServices = Client("carol", "3333")
        Dim events As New List(Of AlcStaticState)
        ' Static-state events are collected under a lock because they arrive while the test polls.
        ' They are awaited separately from the synchronous getStaticState reads.
        AddHandler c.OnPhoneStaticState, Sub(e As PhoneStaticStateEvent)
                                             SyncLock events
                                                 events.Add(e.content)
                                             End SyncLock
                                         End Sub
        Subscribe(c)
        ' getStaticState shows the change at once, while the matching event has to be awaited.
        Assert.Equal(0, c.activateDoNotDisturb().code)
        Assert.True(c.getStaticState().doNotDisturbActivated)
        Assert.True(TestPbx.WaitFor(Function() events.Exists(Function(s) s.doNotDisturbActivated)))
        Assert.Equal(0, c.cancelDoNotDisturb().code)
        Assert.False(c.getStaticState().doNotDisturbActivated)

        Dim forward As New SetForwardInvoke()
        forward.feature = New Forward()
        ' An immediate forward to a number reports the NUMBER target, the number and a name, which
        ' is asserted here for target 100.
        forward.feature.forwardType = ForwardType.immediate
        forward.feature.number = "100"
        Assert.Equal(0, c.activateForward(forward).code)
        Dim state As AlcForwardState = c.getStaticState().forwardState
        Assert.Equal(AlcForwardType.IMMEDIATE, state.type)
        Assert.Equal(AlcForwardTargetType.NUMBER, state.targetType)
        Assert.Equal("100", state.targetNumber)
        Assert.Equal("Alice", state.name)
        forward.feature.forwardType = ForwardType.onBusy
        ' With onVM set, an on-busy forward reports the VOICE_MAIL target and "500" as its number,
        ' not the "100" given.
        forward.feature.onVM = True
        Assert.Equal(0, c.activateForward(forward).code)
        state = c.getStaticState().forwardState
        Assert.Equal(AlcForwardType.ON_BUSY, state.type)
        Assert.Equal(AlcForwardTargetType.VOICE_MAIL, state.targetType)
        Assert.Equal("500", state.targetNumber)
        Assert.True(TestPbx.WaitFor(Function() events.Exists(Function(s) s.forwardState.type = AlcForwardType.ON_BUSY)))
        Assert.Equal(0, c.cancelForward().code)
        Assert.Equal(AlcForwardType.NO_FORWARD, c.getStaticState().forwardState.type)
        c.Logout()
    End Sub

    <Fact>
    Public Sub ChangedPasswordIsTheOneLoginChecks()
        Dim c As XMLServices = Client("bob", "2222")
        Dim change As New ChangePassword()
        change.oldPassword = "9999"
        change.newPassword = "4242"
        ' A wrong old password is refused with a nonzero code, and the password stays unchanged.
        Assert.NotEqual(0, c.changePassword(change).code)
        change.oldPassword = "2222"
        Try
            Assert.Equal(0, c.changePassword(change).code)
            ' After the change, the old password fails and the new one logs in. The Finally puts
            ' the old password back on the PBX's user record for the other tests.
            Assert.False(NewClient("bob", "2222").Login())
            Dim again As XMLServices = NewClient("bob", "4242")
            Assert.True(again.Login())
            again.Logout()
        Finally
            TestPbx.Server.Pbx.UserByLogin("bob").Password = "2222"
        End Try
        c.Logout()
    End Sub

    <Fact>
    Public Sub SpeedDialKeysAreCreatedModifiedAndDeleted()
        Dim c As XMLServices = Client("carol", "3333")
        For Each label As String In {"Alice", "Bob"}
            Dim create As New CreateSDK()
            create.elt = New NewKey()
            ' Two keys are created, at positions 1 and 2 and pointing to entries 100 and 101.
            ' getSDK lists them in that order.
            create.elt.position = If(label = "Alice", 1, 2)
            create.elt.label = label
            create.elt.repId = New ItemId()
            create.elt.repId.diffId = If(label = "Alice", 100, 101)
            Assert.Equal(0, c.createSDK(create).code)
        Next
        Dim keys As SDKResult = c.getSDK()
        Assert.Equal(2, keys.total)
        Assert.Equal({"Alice", "Bob"}, keys.content.Select(Function(k) k.label))
        Assert.Equal(101, keys.content(1).repElt.itemId.diffId)

        Dim modify As New SetSDK()
        modify.elt = New ModifiedKey()
        ' The change names the key by the itemId from getSDK and keeps its entry through
        ' repElt.itemId. Position and label are replaced.
        modify.elt.itemId = keys.content(0).itemId
        modify.elt.position = 3
        modify.elt.label = "Alice mobile"
        modify.elt.repId = keys.content(0).repElt.itemId
        Assert.Equal(0, c.modifySDK(modify).code)
        Dim delete As New DeleteSDK()
        delete.elt = New OldKey()
        delete.elt.itemId = keys.content(1).itemId
        Assert.Equal(0, c.deleteSDK(delete).code)
        keys = c.getSDK()
        Assert.Equal(1, keys.total)
        Assert.Equal("Alice mobile", keys.content(0).label)
        Assert.Equal(3, keys.content(0).position)
        ' The second key is already gone, so deleting it again fails. The remaining key is then
        ' deleted by its own itemId.
        Assert.NotEqual(0, c.deleteSDK(delete).code)
        delete.elt.itemId = keys.content(0).itemId
        Assert.Equal(0, c.deleteSDK(delete).code)
        c.Logout()
    End Sub

    <Fact>
    Public Sub PhoneBookFindsTheUsersByName()
        Dim c As XMLServices = Client("alice", "1111")
        Dim search As New GetPhoneBookInvoke()
        search.selector = New Selector()
        ' The name "b" matches one user, number 101. nbItems caps the entries returned.
        search.selector.name = "b"
        search.selector.nbItems = 10
        Dim book As PhoneBookResult = c.getPhoneBook(search)
        Assert.Equal(0, book.status.code)
        Assert.Equal(1, book.total)
        Assert.Equal("101", book.content(0).dirNumber)
        Assert.Equal("Bob", book.content(0).lastName)
        search.selector.name = ""
        ' An empty name matches all 3 users. index 1 with nbItems 1 returns only the second entry,
        ' while total still counts all 3.
        search.selector.index = 1
        search.selector.nbItems = 1
        book = c.getPhoneBook(search)
        Assert.Equal(3, book.total)
        Assert.Equal({"Bob"}, book.content.Select(Function(e) e.lastName))
        c.Logout()
    End Sub

    <Fact>
    Public Sub EndedCallsAreLoggedAcknowledgedAndDeleted()
        Dim c As XMLServices = Client("alice", "1111")
        Dim unanswered As Integer = 0
        ' Interlocked is used because the handler runs apart from the test thread that reads the
        ' counter.
        AddHandler c.OnUnanswdCallNotif, Sub(e As UnansweredCallEvent) Threading.Interlocked.Increment(unanswered)
        Subscribe(c)
        ' The log is cleared first, so the totals below count only the two calls made here.
        Assert.Equal(0, c.deleteAllCallLog().code)
        ' Bob calls and hangs up unanswered; Carol calls and is answered.
        EndCall("alice", PlaceCall("alice", "101", CallState.ringingIncoming))
        Dim answered As OxoServer.PbxCall = PlaceCall("alice", "102", CallState.ringingIncoming)
        ChangeCall("alice", answered, CallState.active)
        EndCall("alice", answered)
        Assert.True(TestPbx.WaitFor(Function() unanswered = 1))

        Dim read As New GetCallLogInvoke()
        read.selector = New CallLogSelector()
        read.selector.nbItems = 10
        Dim log As CallLogResult = c.getCallLog(read)
        Assert.Equal(2, log.total)
        ' The newest call comes first: "102", then "101".
        Assert.Equal({"102", "101"}, log.content.Select(Function(e) e.corrNumber.number))
        Assert.True(log.content(0).calltype.answered)
        Assert.False(log.content(1).calltype.answered)
        Assert.Equal("Bob", log.content(1).corrName)
        Assert.Equal(CallCause.notAnswered, log.content(1).cause)
        ' Only the unanswered call counts. Acknowledging it through modifyCallLog brings the count
        ' to 0.
        Assert.Equal(1, c.getNbUnansweredCall().nbUCall)

        Dim ack As New ModifyCallLog()
        ack.content = {New ItemMod()}
        ack.content(0).id = log.content(1).itemId
        ack.content(0).ack = True
        Assert.Equal(0, c.modifyCallLog(ack).code)
        Assert.Equal(0, c.getNbUnansweredCall().nbUCall)
        Dim delete As New DeleteCallLog()
        delete.content = {log.content(0).itemId}
        ' Deleting the answered entry leaves the acknowledged one. A second delete of the same id
        ' fails.
        Assert.Equal(0, c.deleteCallLog(delete).code)
        log = c.getCallLog(read)
        Assert.Equal(1, log.total)
        Assert.True(log.content(0).acknowledged)
        Assert.NotEqual(0, c.deleteCallLog(delete).code)

        Dim notify As New NotifyCallLog()
        notify.eMailAddress = "alice@example.com"
        notify.options = New NotifyCallLogOptions()
        notify.options.unanswered = True
        ' The address and options are stored on the user's record on the PBX, where the next line
        ' reads them.
        Assert.Equal(0, c.notifyCallLog(notify).code)
        Assert.Equal("alice@example.com", TestPbx.Server.Pbx.UserByLogin("alice").CallLogNotify.eMailAddress)
        Assert.Equal(0, c.deleteAllCallLog().code)
        Assert.Equal(0, c.getCallLog(read).total)
        c.Logout()
    End Sub

    <Fact>
    Public Sub RecordingFollowsTheActiveCall()
        Dim c As XMLServices = Client("alice", "1111")
        ' With no active call, recording is disabled and startRecord is refused.
        Assert.Equal(RecordState.disable, c.getRecordState().state)
        Assert.NotEqual(0, c.startRecord().code)
        Dim active As OxoServer.PbxCall = PlaceCall("alice", "101", CallState.active)
        Try
            Assert.Equal(RecordState.enable, c.getRecordState().state)
            Assert.True(c.getCallRecordCapabilities().startRecord)
            Assert.Equal(0, c.startRecord().code)
            Assert.Equal(RecordState.inProgress, c.getRecordState().state)
            Dim capabilities As AlcCallRecordCapabilities = c.getCallRecordCapabilities()
            ' While recording, only stop and pause are offered. Pausing twice is refused, and
            ' continue returns to inProgress.
            Assert.Equal({False, True, True, False}, {capabilities.startRecord, capabilities.stopRecord, capabilities.pauseRecord, capabilities.continueRecord})
            Assert.Equal(0, c.pauseRecord().code)
            Assert.Equal(RecordState.inProgressPause, c.getRecordState().state)
            Assert.NotEqual(0, c.pauseRecord().code)
            Assert.True(c.getCallRecordCapabilities().continueRecord)
            Assert.Equal(0, c.continueRecord().code)
            Assert.Equal(RecordState.inProgress, c.getRecordState().state)
            Assert.Equal(0, c.stopRecord().code)
            Assert.Equal(RecordState.enable, c.getRecordState().state)
            Assert.Equal(0, c.startRecord().code)
            ' cancelRecord, like stopRecord, returns the state to enable. A stop with nothing
            ' recording is then refused.
            Assert.Equal(0, c.cancelRecord().code)
            Assert.Equal(RecordState.enable, c.getRecordState().state)
            Assert.NotEqual(0, c.stopRecord().code)
        Finally
            EndCall("alice", active)
        End Try
        c.Logout()
    End Sub

    <Fact>
    Public Sub PbxDataIsSetAndRead()
        Dim c As XMLServices = Client("alice", "1111")
        Dim properties As New OxoService.OXOGlobalPropertiesInvoke()
        properties.sessionId = c.SessionID
        properties.oxoGlobalProperties = New OxoService.OXOGlobalProperties()
        properties.oxoGlobalProperties.systemName = "Head office"
        Assert.Equal(0, c.setOXOGlobalProperties(properties).code)
        Dim got As OxoService.OXOGlobalPropertiesResult = c.getOXOGlobalProperties(c.SessionID)
        Assert.Equal(0, got.status.code)
        Assert.Equal("Head office", got.oxoGlobalProperties.systemName)
        ' getOXOTime must give the PBX time within one minute either side of the test's clock.
        Assert.InRange(c.getOXOTime(DateTime.Now.ToString()).time, DateTime.Now.AddMinutes(-1), DateTime.Now.AddMinutes(1))

        Dim profile As New OxoService.setOXOUserProfileInvoke()
        profile.loginName = "alice"
        profile.oxoUserProfile = New OxoService.OXOuserProfile()
        profile.oxoUserProfile.vmailNumber = "501"
        Try
            ' Setting the profile changes the user's voice-mail number on the PBX. The Finally
            ' puts back "500" for later tests.
            Assert.NotNull(c.setOXOUserProfile(profile))
            Assert.Equal("501", TestPbx.Server.Pbx.UserByLogin("alice").VoiceMailNumber)
            ' The PBX refuses an unknown user with a fault: the wrapper returns Nothing.
            profile.loginName = "nobody"
            ' An unknown login makes the PBX answer with a fault, which the wrapper turns into
            ' Nothing.
            Assert.Null(c.setOXOUserProfile(profile))
        Finally
            TestPbx.Server.Pbx.UserByLogin("alice").VoiceMailNumber = "500"
        End Try
        c.Logout()
    End Sub

    <Fact>
    Public Sub ApplicationUsersAreTheLoggedInOnes()
        Dim c As XMLServices = Client("carol", "3333")
        Dim users As AppService.GetUsersAppResult = c.getUsersApp()
        Assert.Equal(0, users.status.code)
        ' Single fails if the login is missing or listed twice. total must equal both the number
        ' of users returned and countSubscribersNumber.
        Dim carol As AppService.User = users.users.Single(Function(u) u.loginName = "carol")
        Assert.Equal("102", carol.mainNumber)
        Assert.Equal("Carol", carol.name)
        Assert.Equal(users.users.Length, users.total)
        Assert.Equal(users.total, c.countSubscribersNumber().total)
        c.Logout()
    End Sub

End Class

Imports ValtaZa
Imports ValtaZa.PhoneService
Imports States = ValtaZa.CallItem.aocCallStates
Imports Caps = ValtaZa.CallItem.aocCallCapabilities
Imports Multi = ValtaZa.CallItems.aocCallsCapabilities

Public Class CallTests

    ' The lines lose any call, tone or call-back request left at the PBX by an earlier test.
    Private Shared Sub Reset(ByVal ParamArray logins() As String)
        ' Send takes the same lock on the PBX object, so an event cannot be sent while these lists
        ' are half cleared.
        SyncLock TestPbx.Server.Pbx
            For Each login As String In logins
                Dim user As OxoServer.User = TestPbx.Server.Pbx.UserByLogin(login)
                user.Calls.Clear()
                user.Tones = ""
                user.CallBacks.Clear()
            Next
        End SyncLock
    End Sub

    ' Monitored extensions of one Session.
    Private Shared Function Lines(ByVal ParamArray logins() As String) As ExtensionItem()
        ' The PBX lists are cleared before the session exists, so nothing left by an earlier test
        ' shows up in the new lines.
        Reset(logins)
        Dim session As Session = TestPbx.NewSession()
        Dim result As New List(Of ExtensionItem)
        For Each login As String In logins
            Dim ext As ExtensionItem = Nothing
            session.ExtensionItems.Add(login, TestPbx.Server.Pbx.UserByLogin(login).Password, ext)
            ' Each line is monitored before the next is added, and the result keeps the order of
            ' the logins: in Lines("alice", "bob"), l(0) is alice's line.
            MonitoringTests.Monitored(ext)
            result.Add(ext)
        Next
        Return result.ToArray()
    End Function

    ''' <summary>
    ''' This returns the first item in the given state, or Nothing if there is none, so a test can
    ''' poll it inside WaitFor until the PBX event has arrived.
    ''' </summary>
    Private Shared Function InState(ByVal ext As ExtensionItem, ByVal state As States) As CallItem
        For Each c As CallItem In ext.CallItems
            If c.State = state Then Return c
        Next
        Return Nothing
    End Function

    ' A call from caller to number, answered at callee; the caller's item.
    Private Shared Function Connected(ByVal caller As ExtensionItem, ByVal callee As ExtensionItem, ByVal number As String) As CallItem
        Dim made As CallItem = caller.CallItems.MakeCall(number)
        ' The callee's item only appears once the PBX's event reaches its session, so the test
        ' waits for it instead of reading it at once.
        Assert.True(TestPbx.WaitFor(Function() InState(callee, States.CallStateAlerting) IsNot Nothing))
        Dim answered As CallItem = InState(callee, States.CallStateAlerting)
        answered.Answer()
        Assert.True(TestPbx.WaitFor(Function() made.State = States.CallStateConnected AndAlso answered.State = States.CallStateConnected))
        Return made
    End Function

    Private Shared Function Idle(ByVal ParamArray lines() As ExtensionItem) As Boolean
        ' Passing one line, as in Idle(l(0)), waits only on that line, whatever the others hold.
        Return TestPbx.WaitFor(Function() Array.TrueForAll(lines, Function(l) l.CallItems.Count = 0))
    End Function

    ' Ends the lines' monitoring, so that their sessions take no more events.
    Private Shared Sub [Stop](ByVal ParamArray lines() As ExtensionItem)
        For Each l As ExtensionItem In lines
            l.MonitorStop()
        Next
    End Sub

    ' Sends an event to the line's sessions on their event channels, as the PBX does.
    Private Shared Sub Send(ByVal login As String, ByVal name As String, ByVal value As Object)
        SyncLock TestPbx.Server.Pbx
            ' The lambda ignores its session argument and gives the same event object to every
            ' session of the user.
            TestPbx.Server.Pbx.Notify(TestPbx.Server.Pbx.UserByLogin(login), "phone", OxoServer.SoapCodec.Phone, name, Function(s) value)
        End SyncLock
    End Sub

    Private Shared Function Change(ByVal callRef As Long, ByVal origin As Integer, ByVal state As CallState, ByVal number As String) As callChangedEvent
        Dim e As New callChangedEvent()
        e.callRef = callRef
        e.callIsPresent = True
        e.origin = origin
        e.state = state
        e.number = number
        e.name = ""
        ' The flag is the bits 1, 4 and 64 combined, which is 69.
        e.changeFlag = 1 Or 4 Or 64
        Return e
    End Function

    Private Shared Function List(ByVal ParamArray calls() As [Call]) As CallEvent
        Dim e As New CallEvent()
        ' List(Nothing) passes Nothing as the whole array, so content is Nothing. A Nothing among
        ' several arguments becomes one empty entry in the list.
        e.content = calls
        Return e
    End Function

    Private Shared Function Entry(ByVal callRef As Long, ByVal number As String, ByVal state As CallState) As [Call]
        Dim c As New [Call]()
        c.callRef = callRef
        c.number = number
        c.name = ""
        c.state = state
        Return c
    End Function

    ' The line's calls as the client reads them from the PBX: "number:state", comma separated.
    Private Shared Function Calls(ByVal ext As ExtensionItem) As String
        Dim state As AlcCallState = ext.session.getCallState()
        ' Alice holding one call to bob reads "101:held". An empty call list gives "".
        Return String.Join(",", Array.ConvertAll(state.calls, Function(c) c.number & ":" & c.state.ToString()))
    End Function

    <Fact>
    Public Sub MakeCallRingsTheOtherLineAnswerConnectsAndClearRemovesBothItems()
        Dim l As ExtensionItem() = Lines("alice", "bob")
        Dim newItems As New List(Of String)
        AddHandler l(0).CallItems.NewCallItem, Sub(ByRef key As Object) newItems.Add(CStr(key))
        Dim made As CallItem = l(0).CallItems.MakeCall("101")
        ' NewCallItem has already been raised when MakeCall returns, with the new item's EntryID
        ' as key, before any PBX event arrives.
        Assert.Equal(New String() {made.EntryID}, newItems.ToArray())
        Assert.True(TestPbx.WaitFor(Function() made.State = States.CallStateInit))
        ' Once in init, the item's CallID is the Ref of the call the PBX made for alice.
        Assert.Equal(TestPbx.Server.Pbx.UserByLogin("alice").Calls(0).Ref, made.CallID)
        Assert.True(TestPbx.WaitFor(Function() InState(l(1), States.CallStateAlerting) IsNot Nothing))
        Dim ringing As CallItem = InState(l(1), States.CallStateAlerting)
        ' Alice's number is 100, bob's is 101 and carol's is 102. The other tests rely on these
        ' numbers too.
        Assert.Equal("100", ringing.OriginalCalledAddress.Number)
        ringing.Answer()
        Assert.True(TestPbx.WaitFor(Function() made.State = States.CallStateConnected AndAlso ringing.State = States.CallStateConnected))
        ringing.Clear()
        Assert.True(Idle(l))
        [Stop](l)
    End Sub

    <Fact>
    Public Sub ConsultationCallThenTransferPutsTheOtherTwoThrough()
        Dim l As ExtensionItem() = Lines("alice", "bob", "carol")
        Dim first As CallItem = Connected(l(0), l(1), "101")
        Dim consultation As CallItem = l(0).CallItems.MakeCall("102")
        ' An item's CallID stays -1 until a PBX call is bound to it, so this also waits for the
        ' consultation's binding.
        Assert.True(TestPbx.WaitFor(Function() InState(l(2), States.CallStateAlerting) IsNot Nothing AndAlso consultation.CallID <> -1))
        ' The line's lists of calls since then leave the first call on hold for the consultation
        Threading.Thread.Sleep(300)
        Assert.Equal(States.CallStateOnHoldForConsultation, first.State)
        Assert.Same(consultation, first.AssociatedConsultationCall)
        InState(l(2), States.CallStateAlerting).Answer()
        Assert.True(TestPbx.WaitFor(Function() first.State = States.CallStateConsultationConnected))
        ' A list giving the consultation before the call it consults leaves that call as it is
        Threading.Thread.Sleep(300)
        ' The capabilities are taken before the out-of-order list is sent, to compare them with
        ' what is left after it.
        Dim capabilities As Integer = first.Capabilities
        Send("alice", "e_callState", List(Entry(consultation.CallID, "102", CallState.active), Entry(first.CallID, "101", CallState.held)))
        Threading.Thread.Sleep(300)
        Assert.NotEqual(0, capabilities)
        Assert.Equal(capabilities, first.Capabilities)
        ' The consulted party hangs up: the first call is plainly on hold, and is taken back
        l(2).CallItems("0").Clear()
        Assert.True(TestPbx.WaitFor(Function() first.State = States.CallStateOnHold AndAlso l(0).CallItems.Count = 1))
        first.Answer()
        Assert.True(TestPbx.WaitFor(Function() first.State = States.CallStateConnected))
        consultation = Connected(l(0), l(2), "102")
        Assert.Equal(States.CallStateConsultationConnected, first.State)
        ' After the transfer alice has no call, and bob and carol are put through: each sees the
        ' other's number as the called address.
        Assert.True(l(0).CallItems.Transfer(first.EntryID, consultation.EntryID))
        Assert.True(Idle(l(0)))
        Assert.True(TestPbx.WaitFor(Function() l(1).CallItems("0").OriginalCalledAddress.Number = "102" AndAlso l(2).CallItems("0").OriginalCalledAddress.Number = "101"))
        Assert.Equal(States.CallStateConnected, l(2).CallItems("0").State)
        l(1).CallItems("0").Clear()
        Assert.True(Idle(l))
        [Stop](l)
    End Sub

    <Fact>
    Public Sub ConsultationThenConferenceWithdrawsMakeCallAndTransferUntilOneLeaves()
        Dim l As ExtensionItem() = Lines("alice", "bob", "carol")
        Dim first As CallItem = Connected(l(0), l(1), "101")
        Dim consultation As CallItem = Connected(l(0), l(2), "102")
        Assert.True(l(0).CallItems.Conference(first.EntryID, consultation.EntryID))
        Assert.True(TestPbx.WaitFor(Function() first.State = States.CallStateConferenced AndAlso consultation.State = States.CallStateConferenced _
            AndAlso l(0).CallItems.Capabilities = (Multi.MultiCallTransfer Or Multi.MultiCallConference Or Multi.MultiCallUnpark)))
        ' The PBX offers transfer on a conferenced call; the item withholds it
        Assert.NotEqual(0L, l(0).session.getCallCapabilities().content(0).capabilities And 16)
        ' The conferenced call is left with clear and DTMF only.
        Assert.Equal(Caps.CallClear Or Caps.CallGenerateDTMF, CType(first.Capabilities, Caps))
        ' While the calls are conferenced, MakeCall gives Nothing, matching the multi-call
        ' capabilities without MakeCall.
        Assert.Null(l(0).CallItems.MakeCall("101"))
        l(2).CallItems("0").Clear()
        ' When carol leaves, alice is back to one connected call, and MakeCall and Pickup come
        ' back among the multi-call capabilities.
        Assert.True(TestPbx.WaitFor(Function() l(0).CallItems.Count = 1 AndAlso first.State = States.CallStateConnected _
            AndAlso l(0).CallItems.Capabilities = (Multi.MultiCallMakeCall Or Multi.MultiCallPickup Or Multi.MultiCallTransfer Or Multi.MultiCallConference Or Multi.MultiCallUnpark)))
        first.Clear()
        Assert.True(Idle(l))
        [Stop](l)
    End Sub

    <Fact>
    Public Sub DtmfPrefixSendsDigitsOnTheCurrentCallAndEmptyAddressGivesNothing()
        Dim l As ExtensionItem() = Lines("alice", "bob")
        ' With no call to send tones on, a "DTMF" address gives Nothing and makes no call at the
        ' PBX. An empty address does the same.
        Assert.Null(l(0).CallItems.MakeCall("DTMF12"))
        Assert.Null(l(0).CallItems.MakeCall(""))
        Assert.Equal(0, TestPbx.Server.Pbx.UserByLogin("alice").Calls.Count)
        Dim made As CallItem = Connected(l(0), l(1), "101")
        ' On a call, the digits after the prefix reach the other party, here bob as "12". The
        ' current item comes back and no item is added.
        Assert.Same(made, l(0).CallItems.MakeCall("DTMF12"))
        Assert.Equal("12", TestPbx.Server.Pbx.UserByLogin("bob").Tones)
        Assert.Equal(1, l(0).CallItems.Count)
        made.Clear()
        Assert.True(Idle(l))
        [Stop](l)
    End Sub

    <Fact>
    Public Sub PickupTakesTheCallRingingAtANumberOrInTheGroup()
        Dim l As ExtensionItem() = Lines("alice", "bob", "carol")
        ' The same ringing call is taken once by number from CallItems and once by group pickup
        ' from the line itself.
        For Each group As Boolean In New Boolean() {False, True}
            Dim made As CallItem = l(0).CallItems.MakeCall("102")
            Assert.True(TestPbx.WaitFor(Function() InState(l(2), States.CallStateAlerting) IsNot Nothing))
            If group Then
                l(1).Pickup("")
            Else
                l(1).CallItems.Pickup("102")
            End If
            Assert.True(TestPbx.WaitFor(Function() l(2).CallItems.Count = 0 AndAlso InState(l(1), States.CallStateConnected) IsNot Nothing _
                AndAlso made.State = States.CallStateConnected AndAlso made.OriginalCalledAddress.Number = "101"))
            Assert.Equal("100", InState(l(1), States.CallStateConnected).OriginalCalledAddress.Number)
            made.Clear()
            Assert.True(Idle(l))
        Next
        [Stop](l)
    End Sub

    <Fact>
    Public Sub OutgoingOriginBindsTheItemOfMakeCallAndIncomingGetsItsOwn()
        Dim alice As ExtensionItem = Lines("alice")(0)
        Dim made As CallItem = alice.CallItems.Add()
        ' An incoming call with origin 5 gets an item of its own, with key "1", and leaves the
        ' unbound item as it is.
        Send("alice", "e_callChange", Change(9001, 5, CallState.ringingIncoming, "102"))
        Assert.True(TestPbx.WaitFor(Function() alice.CallItems.Count = 2))
        Assert.Equal(-1L, made.CallID)
        Assert.Equal(9001L, alice.CallItems("1").CallID)
        ' A ringing outgoing call with origin 9 binds the item that was added and not yet bound.
        Send("alice", "e_callChange", Change(9002, 9, CallState.ringingOutgoing, "101"))
        Assert.True(TestPbx.WaitFor(Function() made.State = States.CallStateInit))
        Assert.Equal(9002L, made.CallID)
        Dim external As CallItem = alice.CallItems.Add()
        ' A later outgoing call with origin 10 binds the newly added item, leaving three items in
        ' all.
        Send("alice", "e_callChange", Change(9003, 10, CallState.ringingOutgoing, "101"))
        Assert.True(TestPbx.WaitFor(Function() external.CallID = 9003))
        Assert.Equal(3, alice.CallItems.Count)
        Send("alice", "e_callState", List(Nothing))
        Assert.True(Idle(alice))
        [Stop](alice)
    End Sub

    <Fact>
    Public Sub CallStateListAddsNamedCallsAndDropsVanishedOnes()
        Dim alice As ExtensionItem = Lines("alice")(0)
        Dim unbound As CallItem = alice.CallItems.Add()
        ' A call with a number gets an item; a bare one does not, nor an empty entry
        Send("alice", "e_callState", List(Entry(9101, "102", CallState.ringingIncoming), Nothing, Entry(9102, "", CallState.ringingIncoming)))
        Assert.True(TestPbx.WaitFor(Function() alice.CallItems.Count = 2 AndAlso alice.CallItems("1").State = States.CallStateAlerting))
        Assert.Equal(9101L, alice.CallItems("1").CallID)
        ' A shorter list: the call gone from it goes, the item not yet bound stays
        Send("alice", "e_callState", List(Entry(9102, "", CallState.ringingIncoming)))
        Assert.True(TestPbx.WaitFor(Function() alice.CallItems.Count = 1))
        Assert.Same(unbound, alice.CallItems("0"))
        Assert.Equal(States.CallStateNone, unbound.State)
        ' A call in init binds the item not yet bound
        Send("alice", "e_callState", List(Entry(9103, "", CallState.init)))
        Assert.True(TestPbx.WaitFor(Function() unbound.State = States.CallStateInit))
        Assert.Equal(9103L, unbound.CallID)
        ' No list: the bound items go
        Send("alice", "e_callState", List(Nothing))
        Assert.True(Idle(alice))
        [Stop](alice)
    End Sub

    <Fact>
    Public Sub AddTakesTheFirstFreeOfTenKeys()
        ' The line is not added to any session, so no PBX is involved in this test.
        Dim items As CallItems = New ExtensionItem().CallItems
        For i As Integer = 0 To 9
            Assert.Equal(CStr(i), items.Add().EntryID)
        Next
        ' With all ten keys "0" to "9" taken, Add gives Nothing. Removing "3" frees that key for
        ' the next Add.
        Assert.Null(items.Add())
        items.Remove("3")
        Assert.Equal("3", items.Add().EntryID)
        Assert.Equal(10, items.Count)
    End Sub

    <Fact>
    Public Sub CallCommandsThatCallItemDoesNotUseChangeTheCallsAtThePbx()
        Reset("alice", "bob", "carol")
        ' TestPbx.Line is used in place of Lines, so these lines are not monitored, and the state
        ' is read from the PBX after each command.
        Dim alice As ExtensionItem = TestPbx.Line("alice", "1111")
        Dim bob As ExtensionItem = TestPbx.Line("bob", "2222")
        Dim carol As ExtensionItem = TestPbx.Line("carol", "3333")
        Dim a As XMLServices = alice.session, b As XMLServices = bob.session, c As XMLServices = carol.session
        Assert.Equal(0, a.makeCall(New MakeCallInvoke With {.callee = "101"}).code)
        ' Bob deflects alice's call to carol, so bob has nothing left and carol sees alice's 100
        ' ringing.
        Assert.Equal(0, b.deflectCall(New DeflectCall With {.callRef = b.getCallState().calls(0).callRef, .number = "102"}).code)
        Assert.Equal("", Calls(bob))
        Assert.Equal("100:ringingIncoming", Calls(carol))
        Assert.Equal(0, c.takeCurrentCall().code)
        Assert.Equal(0, a.holdCall(New HoldCallInvoke With {.callRef = a.getCallState().calls(0).callRef}).code)
        Assert.Equal("102:held", Calls(alice))
        Assert.Equal(0, a.takeCurrentCall().code)
        Assert.Equal("102:active", Calls(alice))
        Assert.Equal(0, a.holdCurrentCall().code)
        a.makeCall(New MakeCallInvoke With {.callee = "101"})
        b.takeCurrentCall()
        ' The held call to carol and the new call to bob are conferenced. Clearing the current
        ' call then drops bob and leaves carol active.
        Assert.Equal(0, a.conferenceCurrentCall().code)
        Assert.Equal("102:conferenced,101:conferenced", Calls(alice))
        Assert.Equal(0, a.clearCurrentCall().code)
        Assert.Equal("102:active", Calls(alice))
        Assert.Equal("", Calls(bob))
        ' A blind transfer to bob takes alice out, and carol's call now rings out to bob.
        Assert.Equal(0, a.blindTransferCurrentCall(New BlindTransferCurrentCall With {.number = "101"}).code)
        Assert.Equal("", Calls(alice))
        Assert.Equal("101:ringingOutgoing", Calls(carol))
        ' A call-back request clears carol's call to bob, and the lines of both are left empty.
        Assert.Equal(0, c.invokeCallBackDuringCall().code)
        Assert.Equal("", Calls(carol) & Calls(bob))
        ' Once bob is free again the PBX rings carol back
        b.makeCall(New MakeCallInvoke With {.callee = "100"})
        a.takeCurrentCall()
        b.clearCurrentCall()
        Assert.Equal("101:ringingIncoming", Calls(carol))
        c.takeCurrentCall()
        a.makeCall(New MakeCallInvoke With {.callee = "101"})
        ' Bob is busy with carol, so alice intrudes. Bob's two calls become conferenced and
        ' alice's call is active. A second intrusion is refused with a non-zero code.
        Assert.Equal(0, a.invokeIntrudeDuringCall().code)
        Assert.Equal("102:conferenced,100:conferenced", Calls(bob))
        Assert.Equal("101:active", Calls(alice))
        Assert.NotEqual(0, a.invokeIntrudeDuringCall().code)
        b.clearCurrentCall()
        c.clearCurrentCall()
        Assert.Equal("", Calls(alice) & Calls(bob) & Calls(carol))
    End Sub

    <Fact>
    Public Sub CallCapabilitiesAndStateReadTheLineCalls()
        Reset("alice", "bob")
        Dim a As XMLServices = TestPbx.Line("alice", "1111").session
        Dim b As XMLServices = TestPbx.Line("bob", "2222").session
        a.makeCall(New MakeCallInvoke With {.callee = "101"})
        Dim state As AlcCallState = a.getCallState()
        Assert.Equal(1, state.total)
        Assert.Equal(state.calls(0).callRef, state.currentCallRef)
        Assert.Equal("Bob", state.calls(0).name)
        ' Ringing: take, clear, deflect
        Dim caps As CallCapabilitiesResult = b.getCallCapabilities()
        Assert.Equal(1, caps.total)
        Assert.Equal(1L Or 2L Or 512L, caps.content(0).capabilities)
        Assert.Equal(caps.content(0).capabilities, b.getCurrentCallCapabilities().capabilities)
        Dim info As CallInfoResult = a.getCallInfo(New GetCallInfo With {.callRef = CStr(state.calls(0).callRef)})
        Assert.Equal(0, info.status.code)
        Assert.Equal("101", info.number)
        Assert.Equal(CallState.ringingOutgoing, info.state)
        ' A call made by makeCall has origin 9, the same origin the event tests use for an
        ' outgoing call.
        Assert.Equal(9, info.origin)
        Assert.True(info.isCurrentCall)
        ' Ringing out: clear, call back
        Assert.Equal(2L Or 128L, info.capabilities)
        ' The callRef "0" matches no call, and the status code is non-zero.
        Assert.NotEqual(0, a.getCallInfo(New GetCallInfo With {.callRef = "0"}).status.code)
        a.clearCurrentCall()
        Assert.Equal(0, a.getCallState().total)
        ' Once alice clears the call, bob has no current call, so his current capabilities come
        ' back with a non-zero status.
        Assert.NotEqual(0, b.getCurrentCallCapabilities().status.code)
    End Sub

End Class

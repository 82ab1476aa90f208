' Part of the stand-in of the PBX's XML API: the calls between its own lines. A call has one side
' on each line (a PbxCall in User.Calls); the XmlPhone call commands change the sides as a plain
' PBX would, and each change goes to the lines concerned as e_callChange events, followed by the
' line's full list of calls as an e_callState event.
Imports ValtaZa.PhoneService

Partial Public Class User
    ' Touch-tone digits heard on this line's calls.
    Public Tones As String = ""
    ' Numbers of the lines to ring back once this line is free.
    Public CallBacks As New List(Of String)
End Class

Partial Public Class Pbx
    ' The other side of each side of a call between two lines; a call to voice mail has none.
    Public ReadOnly Peers As New Dictionary(Of PbxCall, PbxCall)

    Public Function Owner(ByVal side As PbxCall) As User
        Return Users.Find(Function(u) u.Calls.Contains(side))
    End Function

    Public Function Peer(ByVal side As PbxCall) As PbxCall
        Dim p As PbxCall = Nothing
        If side IsNot Nothing Then Peers.TryGetValue(side, p)
        Return p
    End Function
End Class

Partial Public Class PhoneHandler
    ' changeFlag bits, origins and capabilities as the library reads them (OxoCallChangeFlag,
    ' OxoCallOrigin, OxoCallCapabilities)
    Private Const ChangeNumber As Long = 1, ChangeState As Long = 4, ChangeOrigin As Long = 64, ChangeCapabilities As Long = 1024
    Private Const CanTake As Long = 1, CanClear As Long = 2, CanHold As Long = 4, CanReconnect As Long = 8, CanTransfer As Long = 16
    Private Const CanBlindTransfer As Long = 32, CanConference As Long = 64, CanCallBack As Long = 128, CanIntrude As Long = 256
    Private Const CanDeflect As Long = 512, CanDtmf As Long = 1024
    Private Const NotObtainable As Integer = 6, NoSuchCall As Integer = 7

    ' A side that changed during the command being served, with the cause of the change.
    Private Class News
        Public Line As User
        Public Side As PbxCall
        Public Cause As CallCause
        Public Present As Boolean
    End Class

    Private ReadOnly m_news As New List(Of News)
    ' The capabilities last sent for each side, so that a change of them alone is sent too
    Private ReadOnly m_sentCapabilities As New Dictionary(Of PbxCall, Long)

#Region " Call model "
    Private Shared Function SideOf(ByVal line As User, ByVal callRef As Long) As PbxCall
        Return line.Calls.Find(Function(c) c.Ref = callRef)
    End Function

    Private Shared Function LastIn(ByVal line As User, ByVal state As CallState) As PbxCall
        Return line.Calls.FindLast(Function(c) c.State = state)
    End Function

    ' The call the set works on: its connected call, else the last one not on hold, else the last.
    Private Shared Function Current(ByVal line As User) As PbxCall
        Dim c As PbxCall = line.Calls.FindLast(Function(x) x.State = CallState.active OrElse x.State = CallState.conferenced)
        If c Is Nothing Then c = line.Calls.FindLast(Function(x) x.State <> CallState.held)
        If c Is Nothing AndAlso line.Calls.Count > 0 Then c = line.Calls(line.Calls.Count - 1)
        Return c
    End Function

    Private Shared Function Busy(ByVal line As User) As Boolean
        Return line IsNot Nothing AndAlso line.Calls.Exists(Function(c) c.State = CallState.active OrElse c.State = CallState.conferenced)
    End Function

    Private Function Capabilities(ByVal line As User, ByVal side As PbxCall) As Long
        Select Case side.State
            Case CallState.ringingIncoming
                Return CanTake Or CanClear Or CanDeflect
            Case CallState.ringingOutgoing
                Return CanClear Or CanCallBack Or If(Busy(m_pbx.Owner(m_pbx.Peer(side))), CanIntrude, 0)
            Case CallState.active
                Return CanClear Or CanHold Or CanBlindTransfer Or CanDtmf Or If(LastIn(line, CallState.held) IsNot Nothing, CanTransfer Or CanConference, 0)
            Case CallState.held
                Return CanClear Or CanReconnect Or If(LastIn(line, CallState.active) IsNot Nothing, CanTransfer Or CanConference, 0)
            Case CallState.conferenced
                Return CanClear Or CanTransfer Or CanDtmf
        End Select
        Return CanClear
    End Function

    Private Sub Tell(ByVal side As PbxCall, ByVal cause As CallCause, Optional ByVal present As Boolean = True)
        Dim n As New News()
        n.Line = m_pbx.Owner(side)
        n.Side = side
        n.Cause = cause
        n.Present = present
        m_news.Add(n)
    End Sub

    Private Sub SetState(ByVal side As PbxCall, ByVal state As CallState, ByVal cause As CallCause)
        side.State = state
        Tell(side, cause)
    End Sub

    Private Function NewSide(ByVal line As User, ByVal party As String, ByVal state As CallState, ByVal incoming As Boolean, ByVal cause As CallCause) As PbxCall
        Dim side As New PbxCall()
        side.Ref = m_pbx.NextId()
        side.Party = party
        side.State = state
        side.Incoming = incoming
        side.Internal = True
        line.Calls.Add(side)
        Tell(side, cause)
        Return side
    End Function

    Private Sub Link(ByVal a As PbxCall, ByVal b As PbxCall)
        m_pbx.Peers(a) = b
        m_pbx.Peers(b) = a
    End Sub

    ' A new call from line to target: it rings there.
    Private Sub Dial(ByVal line As User, ByVal target As User, ByVal cause As CallCause)
        Link(NewSide(line, target.Number, CallState.ringingOutgoing, False, cause), NewSide(target, line.Number, CallState.ringingIncoming, True, CallCause.newCall))
    End Sub

    ' Puts the line's connected call on hold, as a PBX does when the set takes up another call.
    Private Sub HoldActive(ByVal line As User, ByVal cause As CallCause)
        For Each c As PbxCall In line.Calls.FindAll(Function(x) x.State = CallState.active)
            SetState(c, CallState.held, cause)
        Next
    End Sub

    ' One side leaves; a conference left with two lines is a plain call again.
    Private Sub Drop(ByVal side As PbxCall, ByVal cause As CallCause)
        Dim line As User = m_pbx.Owner(side)
        Tell(side, cause, False)
        line.Calls.Remove(side)
        m_pbx.Peers.Remove(side)
        Dim left As List(Of PbxCall) = line.Calls.FindAll(Function(c) c.State = CallState.conferenced)
        If left.Count = 1 Then SetState(left(0), CallState.active, CallCause.none)
    End Sub

    ' The call ends on both sides; a line left free rings back who asked for it.
    Private Sub Release(ByVal side As PbxCall, ByVal cause As CallCause)
        Dim peer As PbxCall = m_pbx.Peer(side)
        Dim lines As New List(Of User)
        lines.Add(m_pbx.Owner(side))
        Drop(side, cause)
        If peer IsNot Nothing Then
            lines.Add(m_pbx.Owner(peer))
            Drop(peer, cause)
        End If
        For Each line As User In lines
            If line.Calls.Count = 0 AndAlso line.CallBacks.Count > 0 Then
                Dim asker As User = m_pbx.UserByNumber(line.CallBacks(0))
                If asker.Calls.Count = 0 Then
                    line.CallBacks.RemoveAt(0)
                    Link(NewSide(asker, line.Number, CallState.ringingIncoming, True, CallCause.callBack), NewSide(line, asker.Number, CallState.ringingOutgoing, False, CallCause.callBack))
                End If
            End If
        Next
    End Sub

    ' The line's side is answered, or taken back from hold.
    Private Function Take(ByVal line As User, ByVal side As PbxCall) As AlcStatus
        If side Is Nothing OrElse (side.State <> CallState.ringingIncoming AndAlso side.State <> CallState.held) Then Return Status(NoSuchCall, "No call to take")
        HoldActive(line, CallCause.none)
        If side.State = CallState.ringingIncoming Then SetState(m_pbx.Peer(side), CallState.active, CallCause.none)
        SetState(side, CallState.active, CallCause.none)
        Return Done()
    End Function

    Private Function Hold(ByVal side As PbxCall) As AlcStatus
        If side Is Nothing OrElse side.State <> CallState.active Then Return Status(NoSuchCall, "No call to hold")
        SetState(side, CallState.held, CallCause.none)
        Return Done()
    End Function

    Private Function Clear(ByVal side As PbxCall) As AlcStatus
        If side Is Nothing Then Return Status(NoSuchCall, "No call to clear")
        Release(side, CallCause.none)
        Return Done()
    End Function

    Private Function Conference(ByVal active As PbxCall, ByVal held As PbxCall) As AlcStatus
        If active Is Nothing OrElse held Is Nothing Then Return Status(NoSuchCall, "No calls to conference")
        SetState(held, CallState.conferenced, CallCause.none)
        SetState(active, CallState.conferenced, CallCause.none)
        Return Done()
    End Function

    ' The far side of a call now talks to a voice mail, which is no line.
    Private Sub ToVoiceMail(ByVal far As PbxCall, ByVal number As String, ByVal cause As CallCause)
        m_pbx.Peers.Remove(far)
        far.Party = number
        SetState(far, CallState.active, cause)
    End Sub

    ' The far side of a call now rings target.
    Private Sub Redirect(ByVal far As PbxCall, ByVal target As User, ByVal cause As CallCause)
        far.Party = target.Number
        far.State = CallState.ringingOutgoing
        Tell(far, cause)
        Link(far, NewSide(target, m_pbx.Owner(far).Number, CallState.ringingIncoming, True, CallCause.redirectedIncoming))
    End Sub

    ' The line leaves its two calls and their far sides are put through to each other, or the held
    ' party to the voice mail of the active party's line.
    Private Function Transfer(ByVal line As User, ByVal active As PbxCall, ByVal held As PbxCall, ByVal toVM As Boolean) As AlcStatus
        If active Is Nothing OrElse held Is Nothing Then Return Status(NoSuchCall, "No calls to transfer")
        Dim a As PbxCall = m_pbx.Peer(active)
        Dim h As PbxCall = m_pbx.Peer(held)
        Drop(active, CallCause.transfer)
        Drop(held, CallCause.transfer)
        If toVM Then
            ToVoiceMail(h, m_pbx.Owner(a).VoiceMailNumber, CallCause.transfer)
            Drop(a, CallCause.transfer)
        Else
            Link(a, h)
            a.Party = m_pbx.Owner(h).Number
            h.Party = m_pbx.Owner(a).Number
            If a.State = CallState.ringingIncoming Then
                h.State = CallState.ringingOutgoing
            ElseIf h.State = CallState.ringingIncoming Then
                a.State = CallState.ringingOutgoing
            Else
                a.State = CallState.active
                h.State = CallState.active
            End If
            Tell(a, CallCause.transfer)
            Tell(h, CallCause.transfer)
        End If
        Return Done()
    End Function

    ' The far side of a call that rings another line is taken by this line.
    Private Function Pickup(ByVal line As User, ByVal ringing As PbxCall) As AlcStatus
        If ringing Is Nothing Then Return Status(NoSuchCall, "No call to pick up")
        Dim caller As PbxCall = m_pbx.Peer(ringing)
        Drop(ringing, CallCause.pickupVictim)
        HoldActive(line, CallCause.none)
        caller.Party = line.Number
        SetState(caller, CallState.active, CallCause.pickupOutgoing)
        Link(caller, NewSide(line, m_pbx.Owner(caller).Number, CallState.active, True, CallCause.pickupIncoming))
        Return Done()
    End Function

    ' Sends the command's news: a change event for each changed side, one for each other call of
    ' those lines whose capabilities moved, then each line's list of calls.
    Private Function Done() As AlcStatus
        Dim lines As New List(Of User)
        For Each n As News In m_news
            If Not lines.Contains(n.Line) Then lines.Add(n.Line)
            SendChange(n.Line, n.Side, n.Cause, n.Present, ChangeNumber Or ChangeState Or ChangeOrigin Or ChangeCapabilities)
        Next
        For Each line As User In lines
            For Each c As PbxCall In line.Calls
                If m_sentCapabilities(c) <> Capabilities(line, c) Then SendChange(line, c, CallCause.none, True, ChangeCapabilities)
            Next
            m_pbx.Notify(line, "phone", SoapCodec.Phone, "e_callState", Function(s As PbxSession)
                                                                            Dim e As New CallEvent()
                                                                            e.sessionId = s.Id
                                                                            e.content = line.Calls.ConvertAll(AddressOf ToCall).ToArray()
                                                                            Return e
                                                                        End Function)
            m_pbx.OnLineChanged(line)
        Next
        m_news.Clear()
        Return Status(0, "OK")
    End Function

    Private Sub SendChange(ByVal line As User, ByVal side As PbxCall, ByVal cause As CallCause, ByVal present As Boolean, ByVal flags As Long)
        Dim e As New callChangedEvent()
        e.callRef = side.Ref
        e.callIsPresent = present
        e.cause = cause
        If present Then
            Dim party As User = m_pbx.UserByNumber(side.Party)
            e.changeFlag = flags
            e.number = side.Party
            e.name = If(party Is Nothing, "", party.Name)
            e.state = side.State
            e.origin = Origin(side)
            e.capabilities = Capabilities(line, side)
            e.isCurrentCall = side Is Current(line)
            m_sentCapabilities(side) = e.capabilities
        Else
            ' Nothing to match but the callRef, so that a library that no longer knows the call
            ' makes no new one of it
            e.changeFlag = ChangeState
            e.number = ""
            e.name = ""
            e.state = CallState.releasing
            m_sentCapabilities.Remove(side)
        End If
        m_pbx.Notify(line, "phone", SoapCodec.Phone, "e_callChange", Function(s As PbxSession)
                                                                         e.sessionId = s.Id
                                                                         Return e
                                                                     End Function)
    End Sub

    ' Internal incoming 5, external incoming 6, internal outgoing 9, external outgoing 10
    Private Shared Function Origin(ByVal side As PbxCall) As Integer
        Return If(side.Incoming, If(side.Internal, 5, 6), If(side.Internal, 9, 10))
    End Function

    Private Function ToCall(ByVal side As PbxCall) As [Call]
        Dim c As New [Call]()
        Dim party As User = m_pbx.UserByNumber(side.Party)
        c.callRef = side.Ref
        c.number = side.Party
        c.name = If(party Is Nothing, "", party.Name)
        c.state = side.State
        Return c
    End Function
#End Region

#Region " Call commands "
    Public Function makeCall(ByVal invoke As MakeCallInvoke) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim target As User = m_pbx.UserByNumber(invoke.callee)
        If target Is Nothing OrElse target Is line Then Return Status(NotObtainable, "Number not obtainable")
        ' A call made during a call is a consultation: the first call waits on hold
        HoldActive(line, CallCause.consultation)
        Dial(line, target, CallCause.makecall)
        Return Done()
    End Function

    Public Function takeCall(ByVal invoke As TakeCallInvoke) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Take(line, SideOf(line, invoke.callRef))
    End Function

    Public Function takeCurrentCall(ByVal sessionId As String) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Take(line, Current(line))
    End Function

    Public Function clearCall(ByVal invoke As ClearCallInvoke) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Clear(SideOf(line, invoke.callRef))
    End Function

    Public Function clearCurrentCall(ByVal sessionId As String) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Clear(Current(line))
    End Function

    Public Function holdCall(ByVal invoke As HoldCallInvoke) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Hold(SideOf(line, invoke.callRef))
    End Function

    Public Function holdCurrentCall(ByVal sessionId As String) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Hold(Current(line))
    End Function

    ' The active call ends and the held one is taken back.
    Public Function reconnectCall(ByVal invoke As ReconnectCall) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim held As PbxCall = SideOf(line, invoke.heldCall)
        If SideOf(line, invoke.activeCall) Is Nothing OrElse held Is Nothing OrElse held.State <> CallState.held Then Return Status(NoSuchCall, "No calls to reconnect")
        Release(SideOf(line, invoke.activeCall), CallCause.none)
        Return Take(line, held)
    End Function

    Public Function conferenceCall(ByVal invoke As ConferenceCallInvoke) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Conference(SideOf(line, invoke.activeCall), SideOf(line, invoke.heldCall))
    End Function

    Public Function conferenceCurrentCall(ByVal sessionId As String) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Conference(LastIn(line, CallState.active), LastIn(line, CallState.held))
    End Function

    Public Function transferCall(ByVal invoke As TransferCallInvoke) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Return Transfer(line, SideOf(line, invoke.activeCall), SideOf(line, invoke.heldCall), invoke.toVM)
    End Function

    ' The current call and the held one; to voice mail, a call alone goes to the line's own mailbox.
    Public Function transferCurrentCall(ByVal sessionId As String, ByVal toVM As Boolean) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim c As PbxCall = Current(line)
        Dim held As PbxCall = LastIn(line, CallState.held)
        If toVM AndAlso c IsNot Nothing AndAlso (held Is Nothing OrElse held Is c) Then
            Dim far As PbxCall = m_pbx.Peer(c)
            Drop(c, CallCause.transfer)
            ToVoiceMail(far, line.VoiceMailNumber, CallCause.transfer)
            Return Done()
        End If
        Return Transfer(line, c, If(held Is c, Nothing, held), toVM)
    End Function

    ' The current call's far side rings the number (or goes to its voice mail); the line leaves.
    Public Function blindTransferCurrentCall(ByVal invoke As BlindTransferCurrentCall) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim target As User = m_pbx.UserByNumber(invoke.number)
        If target Is Nothing Then Return Status(NotObtainable, "Number not obtainable")
        Dim c As PbxCall = Current(line)
        If c Is Nothing Then Return Status(NoSuchCall, "No call to transfer")
        Dim far As PbxCall = m_pbx.Peer(c)
        Drop(c, CallCause.transfer)
        If invoke.toVM Then
            ToVoiceMail(far, target.VoiceMailNumber, CallCause.transfer)
        Else
            Redirect(far, target, CallCause.transfer)
        End If
        Return Done()
    End Function

    ' A call ringing at the line is sent on to the number.
    Public Function deflectCall(ByVal invoke As DeflectCall) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim target As User = m_pbx.UserByNumber(invoke.number)
        If target Is Nothing OrElse target Is line Then Return Status(NotObtainable, "Number not obtainable")
        Dim side As PbxCall = SideOf(line, invoke.callRef)
        If side Is Nothing OrElse side.State <> CallState.ringingIncoming Then Return Status(NoSuchCall, "No call to deflect")
        Dim far As PbxCall = m_pbx.Peer(side)
        Drop(side, CallCause.redirectedOutgoing)
        Redirect(far, target, CallCause.redirected)
        Return Done()
    End Function

    ' The line's call rings unanswered: it ends, and the PBX rings the line back once the called
    ' line is free.
    Public Function invokeCallBackDuringCall(ByVal sessionId As String) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim c As PbxCall = Current(line)
        If c Is Nothing OrElse c.State <> CallState.ringingOutgoing Then Return Status(NoSuchCall, "No call to call back")
        Dim called As User = m_pbx.Owner(m_pbx.Peer(c))
        Release(c, CallCause.callCancelled)
        called.CallBacks.Add(line.Number)
        Return Done()
    End Function

    ' The line's call rings at a busy line: it joins that line's call, which becomes a conference.
    Public Function invokeIntrudeDuringCall(ByVal sessionId As String) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim c As PbxCall = Current(line)
        Dim ringing As PbxCall = m_pbx.Peer(c)
        If c Is Nothing OrElse c.State <> CallState.ringingOutgoing OrElse Not Busy(m_pbx.Owner(ringing)) Then Return Status(NoSuchCall, "No call to intrude on")
        Dim called As User = m_pbx.Owner(ringing)
        SetState(LastIn(called, CallState.active), CallState.conferenced, CallCause.none)
        SetState(ringing, CallState.conferenced, CallCause.none)
        SetState(c, CallState.active, CallCause.none)
        Return Done()
    End Function

    Public Function pickupCall(ByVal invoke As PickupCall) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim ringingLine As User = m_pbx.UserByNumber(invoke.number)
        Return Pickup(line, If(ringingLine Is Nothing OrElse ringingLine Is line, Nothing, LastIn(ringingLine, CallState.ringingIncoming)))
    End Function

    ' All the PBX's lines are one pickup group.
    Public Function groupPickup(ByVal sessionId As String) As AlcStatus
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim ringing As PbxCall = Nothing
        For Each u As User In m_pbx.Users
            If u IsNot line AndAlso ringing Is Nothing Then ringing = LastIn(u, CallState.ringingIncoming)
        Next
        Return Pickup(line, ringing)
    End Function

    ' The digits go to the far side of the current call.
    Public Function sendDTMF(ByVal invoke As SendDTMF) As AlcStatus
        Dim line As User = LineOf(invoke.sessionId)
        If line Is Nothing Then Return SessionUnknown()
        Dim c As PbxCall = Current(line)
        If c Is Nothing OrElse (c.State <> CallState.active AndAlso c.State <> CallState.conferenced) Then Return Status(NoSuchCall, "No connected call")
        If m_pbx.Peer(c) IsNot Nothing Then m_pbx.Owner(m_pbx.Peer(c)).Tones &= invoke.number
        Return Status(0, "OK")
    End Function
#End Region

#Region " Call reads "
    Public Function getCallState(ByVal sessionId As String) As AlcCallState
        Dim result As New AlcCallState()
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        result.status = Status(0, "OK")
        result.calls = line.Calls.ConvertAll(AddressOf ToCall).ToArray()
        result.total = result.calls.Length
        If Current(line) IsNot Nothing Then result.currentCallRef = Current(line).Ref
        Return result
    End Function

    Public Function getCallCapabilities(ByVal sessionId As String) As CallCapabilitiesResult
        Dim result As New CallCapabilitiesResult()
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        result.status = Status(0, "OK")
        result.content = line.Calls.ConvertAll(Function(c)
                                                   Dim info As New CallInfo()
                                                   info.callRef = c.Ref
                                                   info.capabilities = Capabilities(line, c)
                                                   Return info
                                               End Function).ToArray()
        result.total = result.content.Length
        Return result
    End Function

    Public Function getCurrentCallCapabilities(ByVal sessionId As String) As CurrentCallCapabilitiesResult
        Dim result As New CurrentCallCapabilitiesResult()
        Dim line As User = LineOf(sessionId)
        If line Is Nothing Then
            result.status = SessionUnknown()
        ElseIf Current(line) Is Nothing Then
            result.status = Status(NoSuchCall, "No current call")
        Else
            result.status = Status(0, "OK")
            result.capabilities = Capabilities(line, Current(line))
        End If
        Return result
    End Function

    Public Function getCallInfo(ByVal invoke As GetCallInfo) As CallInfoResult
        Dim result As New CallInfoResult()
        Dim line As User = LineOf(invoke.sessionId)
        Dim side As PbxCall = Nothing
        If line IsNot Nothing AndAlso IsNumeric(invoke.callRef) Then side = SideOf(line, CLng(invoke.callRef))
        If line Is Nothing Then
            result.status = SessionUnknown()
        ElseIf side Is Nothing Then
            result.status = Status(NoSuchCall, "No such call")
        Else
            Dim c As [Call] = ToCall(side)
            result.status = Status(0, "OK")
            result.number = c.number
            result.name = c.name
            result.state = c.state
            result.origin = Origin(side)
            result.isCurrentCall = side Is Current(line)
            result.capabilities = Capabilities(line, side)
        End If
        Return result
    End Function
#End Region
End Class

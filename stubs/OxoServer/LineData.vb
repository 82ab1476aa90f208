' Part of the stand-in of the PBX's XML API: the data the PBX keeps for each line besides its
' calls (personal attendant, dynamic routing, speed-dial keys, call log, call recording), and the
' call log, which the PBX writes as each call of a line ends.
Imports ValtaZa.PhoneService

Partial Public Class User
    Public PersonalAttendant As New PersonalAttendantResult()
    Public DynamicRouting As New DynamicRoutingResult()
    Public SpeedDialKeys As New List(Of Key)
    ' Oldest first.
    Public CallLog As New List(Of CallLogElt)
    ' What notifyCallLog last asked for.
    Public CallLogNotify As NotifyCallLog
    ' The Ref of the call being recorded, 0 when none; and whether its recording is paused.
    Public RecordRef As Long
    Public RecordPaused As Boolean
    ' The log entry of each call on the line, by Ref, until the call ends.
    Public CallsSeen As New Dictionary(Of Long, CallLogElt)
End Class

Partial Public Class Pbx
    ' A new item id: the time in seconds and a number that tells apart items of the same second.
    Public Function NewItemId() As ItemId
        Dim id As New ItemId()
        id.timeId = CLng((DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalSeconds)
        id.diffId = NextId()
        Return id
    End Function

    ' Follows the line's calls: an entry is opened for each new call, marked answered once the call
    ' is active, and written to the call log when the call is gone. An unanswered incoming call is
    ' told to the user's subscribed phone sessions.
    Private Sub LogCalls(ByVal user As User) Handles Me.LineChanged
        Dim now As String = DateTime.Now.ToString("s")
        For Each c As PbxCall In user.Calls
            Dim entry As CallLogElt = Nothing
            If Not user.CallsSeen.TryGetValue(c.Ref, entry) Then
                entry = New CallLogElt()
                entry.dirNumber = user.Number
                entry.corrNumber = New TypedNumber()
                entry.corrNumber.number = c.Party
                Dim party As User = UserByNumber(c.Party)
                If party IsNot Nothing Then entry.corrName = party.Name
                entry.calltype = New CallType()
                entry.calltype.incoming = c.Incoming
                entry.calltype.external = Not c.Internal
                entry.dateOfBegin = now
                user.CallsSeen(c.Ref) = entry
            End If
            If c.State = CallState.active AndAlso Not entry.calltype.answered Then
                entry.calltype.answered = True
                entry.dateOfConvers = now
            End If
        Next
        For Each ref As Long In New List(Of Long)(user.CallsSeen.Keys)
            If user.Calls.Exists(Function(c) c.Ref = ref) Then Continue For
            Dim entry As CallLogElt = user.CallsSeen(ref)
            user.CallsSeen.Remove(ref)
            entry.itemId = NewItemId()
            entry.dateOfEnd = now
            entry.cause = If(entry.calltype.answered, CallCause.none, CallCause.notAnswered)
            user.CallLog.Add(entry)
            If entry.calltype.incoming AndAlso Not entry.calltype.answered Then
                Notify(user, "phone", SoapCodec.Phone, "e_unanswdCallNotif", Function(s As PbxSession)
                                                                              Dim e As New UnansweredCallEvent()
                                                                              e.sessionId = s.Id
                                                                              Return e
                                                                          End Function)
            End If
        Next
    End Sub
End Class

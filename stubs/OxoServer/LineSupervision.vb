' Part of the stand-in of the PBX's XML API: the XmlSupervision operations, on the state of the
' PBX's lines (idle, busy, ringing, forwarded, do-not-disturb, nomadic). A session supervises
' either by polling (supervise, then synchronize returns the lines changed since the last call)
' or by events (subscribe, then each change goes out as e_Supervisions and e_Devices on the event
' channel).
Imports ValtaZa.SupervisionService

Partial Public Class Pbx
    ' False stands for a PBX release without event supervision: snapshot and subscribe then
    ' answer the SOAP fault "Server fault" of an operation that release lacks.
    Public SupervisionEvents As Boolean = True
End Class

Partial Public Class SupervisionHandler
    ' Polling sessions by id, with the numbers of the lines changed since their last synchronize.
    Private ReadOnly m_polling As New Dictionary(Of String, List(Of String))
    ' Sessions that receive the supervision events.
    Private ReadOnly m_subscribed As New List(Of PbxSession)

    Private Shared Function Status(ByVal code As Integer, ByVal label As String) As AlcStatus
        Dim s As New AlcStatus()
        s.code = code
        s.label = label
        Return s
    End Function

    Private Sub CheckEvents()
        If Not m_pbx.SupervisionEvents Then Throw New NotSupportedException("Server fault")
    End Sub

    ' The line's state as supervision data. Do-not-disturb is sent without the forward state,
    ' which would cancel it on the client.
    Private Shared Function LineState(ByVal user As User) As Supervision
        Dim s As New Supervision()
        s.number = user.Number
        s.staticState = New AlcStaticStateEx()
        If user.StaticState.doNotDisturbActivated Then
            s.staticState.doNotDisturbActivated = True
            s.staticState.doNotDisturbActivatedSpecified = True
        Else
            Dim f As ValtaZa.PhoneService.AlcForwardState = user.StaticState.forwardState
            s.staticState.forwardState = New AlcForwardState()
            s.staticState.forwardState.type = CType(f.type, AlcForwardType)
            s.staticState.forwardState.typeSpecified = True
            s.staticState.forwardState.targetType = CType(f.targetType, AlcForwardTargetType)
            s.staticState.forwardState.targetTypeSpecified = True
            s.staticState.forwardState.targetNumber = If(f.targetNumber, "")
        End If
        s.nomadMode = If(user.NomadNumber = "", NomadMode.local, NomadMode.privatePhone)
        s.nomadModeSpecified = True
        If user.NomadNumber <> "" Then s.Ext1 = user.NomadNumber
        ' A line without calls is idle: no dynamic state. Else the state of its first call.
        If user.Calls.Count > 0 Then
            Dim c As PbxCall = user.Calls(0)
            s.dynamicState = New AlcDynamicState()
            s.dynamicState.callState = CType(c.State, CallState)
            s.dynamicState.callStateSpecified = True
            s.dynamicState.callType = New CallType()
            s.dynamicState.callType.incoming = c.Incoming
            s.dynamicState.callType.incomingSpecified = True
            s.dynamicState.callType.external = Not c.Internal
            s.dynamicState.callType.externalSpecified = True
        End If
        Return s
    End Function

    Private Shared Function Modified(ByVal number As String) As Device
        Dim d As New Device()
        d.number = number
        d.status = AlcDeviceStatus.MODIFIED
        Return d
    End Function

    ' A changed line: an event to each subscribed session, a pending change for each polling one.
    Private Sub OnLineChanged(ByVal user As User)
        SyncLock m_pbx
            For Each s As PbxSession In m_subscribed
                m_pbx.Send(s, SoapCodec.Supervision, "e_Supervisions", New Supervision() {LineState(user)})
                m_pbx.Send(s, SoapCodec.Supervision, "e_Devices", New Device() {Modified(user.Number)})
            Next
            For Each changed As List(Of String) In m_polling.Values
                If Not changed.Contains(user.Number) Then changed.Add(user.Number)
            Next
        End SyncLock
    End Sub

    ' Supervises every line of the PBX; the first synchronize returns them all.
    Public Function supervise(ByVal invoke As Invoke) As SuperviseResult
        Dim result As New SuperviseResult()
        If m_pbx.Session(invoke.sessionId) Is Nothing Then
            result.status = Status(PhoneHandler.UnknownSession, "Unknown session")
            Return result
        End If
        m_polling(invoke.sessionId) = m_pbx.Users.ConvertAll(Function(u) u.Number)
        result.status = Status(0, "OK")
        result.lines = m_polling(invoke.sessionId).ToArray()
        Return result
    End Function

    Public Function unsupervise(ByVal invoke As Invoke) As SuperviseResult
        Dim result As New SuperviseResult()
        If m_pbx.Session(invoke.sessionId) Is Nothing Then
            result.status = Status(PhoneHandler.UnknownSession, "Unknown session")
        ElseIf Not m_polling.Remove(invoke.sessionId) Then
            result.status = Status(6, "Not supervised")
        Else
            result.status = Status(0, "OK")
        End If
        Return result
    End Function

    ' The lines changed since the last call: their state, and each as a modified device.
    Public Function synchronize(ByVal invoke As Invoke) As SynchronizeResult
        Dim result As New SynchronizeResult()
        If m_pbx.Session(invoke.sessionId) Is Nothing Then
            result.status = Status(PhoneHandler.UnknownSession, "Unknown session")
        ElseIf Not m_polling.ContainsKey(invoke.sessionId) Then
            result.status = Status(6, "Not supervised")
        Else
            Dim changed As List(Of String) = m_polling(invoke.sessionId)
            result.status = Status(0, "OK")
            result.supervisions = changed.ConvertAll(Function(n) LineState(m_pbx.UserByNumber(n))).ToArray()
            result.Devices = changed.ConvertAll(AddressOf Modified).ToArray()
            changed.Clear()
        End If
        Return result
    End Function

    ' The state of every line.
    Public Function snapshot(ByVal sessionId As String) As SynchronizeResult
        CheckEvents()
        Dim result As New SynchronizeResult()
        If m_pbx.Session(sessionId) Is Nothing Then
            result.status = Status(PhoneHandler.UnknownSession, "Unknown session")
        Else
            result.status = Status(0, "OK")
            result.supervisions = m_pbx.Users.ConvertAll(AddressOf LineState).ToArray()
        End If
        Return result
    End Function

    Public Function subscribe(ByVal SubscribeInvoke As SubscribeInvoke) As AlcStatus
        CheckEvents()
        Dim session As PbxSession = m_pbx.Session(SubscribeInvoke.sessionId)
        If session Is Nothing Then Return Status(PhoneHandler.UnknownSession, "Unknown session")
        If Not m_pbx.Subscribe(session, SubscribeInvoke.subscribeId) Then Return Status(2, "Unknown subscription")
        If Not m_subscribed.Contains(session) Then m_subscribed.Add(session)
        Return Status(0, "OK")
    End Function

    Public Function unsubscribe(ByVal sessionId As String) As AlcStatus
        Dim session As PbxSession = m_pbx.Session(sessionId)
        If session Is Nothing Then Return Status(PhoneHandler.UnknownSession, "Unknown session")
        m_subscribed.Remove(session)
        Return Status(0, "OK")
    End Function
End Class

' Part of the stand-in of the PBX's XML API: the XmlPhone operations on a line's services and
' data: capabilities, nomadic state, personal attendant, dynamic routing, DND and forward by
' command, password, speed-dial keys, phone book, call log and call recording. Each method has the
' name and parameters of the library's proxy method it answers.
Imports System.Linq
Imports System.Reflection
Imports ValtaZa.PhoneService

Partial Public Class PhoneHandler

    ' The user of a known session, or Nothing.
    ' Whether this stand-in serves the operation of that name.
    Private Shared Function Serves(ByVal operation As String) As Boolean
        Return GetType(PhoneHandler).GetMethod(operation) IsNot Nothing
    End Function

#Region "Capabilities and state"
    Public Function getPhoneCapabilities(ByVal sessionId As String) As AlcPhoneCapabilities
        Dim result As New AlcPhoneCapabilities()
        result.status = Known(sessionId)
        If result.status.code <> 0 Then Return result
        result.events = Serves("subscribe")
        result.nomadic = Serves("nomadLogin")
        result.telephony = Serves("makeCall")
        result.callRecord = Serves("startRecord")
        result.callLog = Serves("getCallLog")
        result.repertory = Serves("getPhoneBook")
        Return result
    End Function

    ' Each flag tells whether the operation of its name is served (transfertCurrentCall is the
    ' flag of transferCurrentCall); the flags of call kinds that no operation makes stay False.
    Public Function getTelephonyCapabilities(ByVal sessionId As String) As AlcTelephonyCapabilities
        Dim result As New AlcTelephonyCapabilities()
        result.status = Known(sessionId)
        If result.status.code <> 0 Then Return result
        For Each flag As FieldInfo In GetType(AlcTelephonyCapabilities).GetFields()
            If flag.FieldType Is GetType(Boolean) Then flag.SetValue(result, Serves(flag.Name.Replace("transfert", "transfer")))
        Next
        Return result
    End Function

    ' What the line's set can have programmed through this stand-in. There is no status to carry
    ' an unknown session, so that is a fault.
    Public Function getPhoneSetProgrammingCapabilities(ByVal sessionId As String) As AlcPhoneSetProgrammingCapabilities
        If LineOf(sessionId) Is Nothing Then Throw New ArgumentException("Unknown session")
        Dim result As New AlcPhoneSetProgrammingCapabilities()
        result.cancelForward = Serves("cancelForward")
        result.clickAndDial = Serves("makeCall")
        result.doNotDisturb = Serves("activateDoNotDisturb")
        result.immediateForward = Serves("activateForward")
        result.forwardOnBusy = Serves("activateForward")
        result.forwardOnNoAnswer = Serves("setForwardState")
        result.sdk = Serves("createSDK")
        result.secretCodeModification = Serves("changePassword")
        Return result
    End Function

    Public Function getNomadicState(ByVal sessionId As String) As NomadicStateResult
        Dim result As New NomadicStateResult()
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        result.status = Status(0, "OK")
        result.state = If(user.NomadNumber = "", NomadMode.local, NomadMode.privatePhone)
        result.homeNumber = user.NomadNumber
        Return result
    End Function

    ' The incoming calls of the call log that were not answered and not yet acknowledged.
    Public Function getNbUnansweredCall(ByVal sessionId As String) As NbUCallResult
        Dim result As New NbUCallResult()
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        result.status = Status(0, "OK")
        result.nbUCall = user.CallLog.Where(Function(e) e.calltype.incoming AndAlso Not e.calltype.answered AndAlso Not e.acknowledged).Count()
        Return result
    End Function
#End Region

#Region "Personal attendant"
    Private Function SetPersonalAttendantState(ByVal sessionId As String, ByVal active As Boolean) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        user.PersonalAttendant.personalAttendantState = active
        Return Status(0, "OK")
    End Function

    Public Function activatePersonalAttendant(ByVal sessionId As String) As AlcStatus
        Return SetPersonalAttendantState(sessionId, True)
    End Function

    Public Function cancelPersonalAttendant(ByVal sessionId As String) As AlcStatus
        Return SetPersonalAttendantState(sessionId, False)
    End Function

    Public Function setPersonalAttendant(ByVal invoke As SetPersonalAttendant) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        user.PersonalAttendant.internalNumber = invoke.internalNumber
        user.PersonalAttendant.externalNumber = invoke.externalNumber
        user.PersonalAttendant.mobileNumber = invoke.mobileNumber
        user.PersonalAttendant.operator = invoke.operator
        Return Status(0, "OK")
    End Function

    Public Function getPersonalAttendant(ByVal sessionId As String) As PersonalAttendantResult
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then
            Dim unknown As New PersonalAttendantResult()
            unknown.status = SessionUnknown()
            Return unknown
        End If
        user.PersonalAttendant.status = Status(0, "OK")
        Return user.PersonalAttendant
    End Function
#End Region

#Region "Dynamic routing"
    Public Function activateDynamicRouting(ByVal invoke As ActivateDynamicRoutingInvoke) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        user.DynamicRouting.dynamicRoutingState = True
        user.DynamicRouting.number = invoke.number
        user.DynamicRouting.delay = invoke.delay
        user.DynamicRouting.vmail = invoke.toVM
        Return Status(0, "OK")
    End Function

    Public Function cancelDynamicRouting(ByVal sessionId As String) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        user.DynamicRouting.dynamicRoutingState = False
        Return Status(0, "OK")
    End Function

    Public Function getDynamicRouting(ByVal sessionId As String) As DynamicRoutingResult
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then
            Dim unknown As New DynamicRoutingResult()
            unknown.status = SessionUnknown()
            Return unknown
        End If
        user.DynamicRouting.status = Status(0, "OK")
        Return user.DynamicRouting
    End Function
#End Region

#Region "DND and forward by command"
    ' The same static state as setDoNotDisturbState and setForwardState change, with its event.
    Private Function SetDoNotDisturb(ByVal sessionId As String, ByVal active As Boolean) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        user.StaticState.doNotDisturbActivated = active
        StaticStateChanged(user)
        Return Status(0, "OK")
    End Function

    Public Function activateDoNotDisturb(ByVal sessionId As String) As AlcStatus
        Return SetDoNotDisturb(sessionId, True)
    End Function

    Public Function cancelDoNotDisturb(ByVal sessionId As String) As AlcStatus
        Return SetDoNotDisturb(sessionId, False)
    End Function

    ' The line's forward: to the voice mail, or to a number (with its user's name when it is a
    ' line of this PBX), or none.
    Private Function SetForward(ByVal sessionId As String, ByVal type As AlcForwardType, ByVal onVM As Boolean, ByVal number As String) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        Dim state As New AlcForwardState()
        state.type = type
        If type = AlcForwardType.NO_FORWARD Then
            state.targetType = AlcForwardTargetType.NONE
        ElseIf onVM Then
            state.targetType = AlcForwardTargetType.VOICE_MAIL
            state.targetNumber = user.VoiceMailNumber
        Else
            state.targetType = AlcForwardTargetType.NUMBER
            state.targetNumber = number
            Dim target As User = m_pbx.UserByNumber(number)
            If target IsNot Nothing Then state.name = target.Name
        End If
        user.StaticState.forwardState = state
        StaticStateChanged(user)
        Return Status(0, "OK")
    End Function

    Public Function activateForward(ByVal invoke As SetForwardInvoke) As AlcStatus
        Dim type As AlcForwardType
        Select Case invoke.feature.forwardType
            Case ForwardType.immediate
                type = AlcForwardType.IMMEDIATE
            Case ForwardType.onBusy
                type = AlcForwardType.ON_BUSY
            Case Else
                type = AlcForwardType.NO_FORWARD
        End Select
        Return SetForward(invoke.sessionId, type, invoke.feature.onVM, invoke.feature.number)
    End Function

    Public Function cancelForward(ByVal sessionId As String) As AlcStatus
        Return SetForward(sessionId, AlcForwardType.NO_FORWARD, False, Nothing)
    End Function
#End Region

    ' The new password is the one login checks from now on.
    Public Function changePassword(ByVal invoke As ChangePassword) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        If invoke.oldPassword <> user.Password Then Return Status(6, "Wrong password")
        user.Password = invoke.newPassword
        Return Status(0, "OK")
    End Function

#Region "Speed-dial keys"
    Private Shared Function SameItem(ByVal a As ItemId, ByVal b As ItemId) As Boolean
        Return a IsNot Nothing AndAlso b IsNot Nothing AndAlso a.timeId = b.timeId AndAlso a.diffId = b.diffId
    End Function

    Public Function getSDK(ByVal sessionId As String) As SDKResult
        Dim result As New SDKResult()
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        result.status = Status(0, "OK")
        result.content = user.SpeedDialKeys.ToArray()
        result.total = result.content.Length
        Return result
    End Function

    ' The new key gets an item id of its own; its repertory entry is the one repId names.
    Public Function createSDK(ByVal invoke As CreateSDK) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        Dim key As New Key()
        key.itemId = m_pbx.NewItemId()
        key.position = invoke.elt.position
        key.label = invoke.elt.label
        key.repElt = New RepertoryElt()
        key.repElt.itemId = invoke.elt.repId
        user.SpeedDialKeys.Add(key)
        Return Status(0, "OK")
    End Function

    Public Function modifySDK(ByVal invoke As SetSDK) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        Dim key As Key = user.SpeedDialKeys.Find(Function(k) SameItem(k.itemId, invoke.elt.itemId))
        If key Is Nothing Then Return Status(7, "No such item")
        key.position = invoke.elt.position
        key.label = invoke.elt.label
        key.repElt.itemId = invoke.elt.repId
        Return Status(0, "OK")
    End Function

    Public Function deleteSDK(ByVal invoke As DeleteSDK) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        If user.SpeedDialKeys.RemoveAll(Function(k) SameItem(k.itemId, invoke.elt.itemId)) = 0 Then Return Status(7, "No such item")
        Return Status(0, "OK")
    End Function
#End Region

    ' The PBX's users whose name starts with the selector's name, in name order: total counts them
    ' all, content holds nbItems of them from index on.
    Public Function getPhoneBook(ByVal invoke As GetPhoneBookInvoke) As PhoneBookResult
        Dim result As New PhoneBookResult()
        If LineOf(invoke.sessionId) Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        Dim found As List(Of User) = m_pbx.Users.Where(Function(u) u.Name.StartsWith(If(invoke.selector.name, ""), StringComparison.OrdinalIgnoreCase)) _
            .OrderBy(Function(u) u.Name, StringComparer.OrdinalIgnoreCase).ToList()
        result.status = Status(0, "OK")
        result.total = found.Count
        result.content = found.Skip(invoke.selector.index).Take(invoke.selector.nbItems).Select(Function(u)
                                                                                                    Dim e As New PhoneBookElt()
                                                                                                    e.dirNumber = u.Number
                                                                                                    e.lastName = u.Name
                                                                                                    Return e
                                                                                                End Function).ToArray()
        Return result
    End Function

#Region "Call log"
    ' Newest first: total counts all entries, content holds nbItems of them from index on.
    Public Function getCallLog(ByVal invoke As GetCallLogInvoke) As CallLogResult
        Dim result As New CallLogResult()
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        result.status = Status(0, "OK")
        result.total = user.CallLog.Count
        result.content = Enumerable.Reverse(user.CallLog).Skip(invoke.selector.index).Take(invoke.selector.nbItems).ToArray()
        Return result
    End Function

    Public Function notifyCallLog(ByVal invoke As NotifyCallLog) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        invoke.sessionId = Nothing
        user.CallLogNotify = invoke
        Return Status(0, "OK")
    End Function

    Public Function modifyCallLog(ByVal invoke As ModifyCallLog) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        For Each change As ItemMod In invoke.content
            Dim entry As CallLogElt = user.CallLog.Find(Function(e) SameItem(e.itemId, change.id))
            If entry Is Nothing Then Return Status(7, "No such item")
            entry.acknowledged = change.ack
        Next
        Return Status(0, "OK")
    End Function

    Public Function deleteCallLog(ByVal invoke As DeleteCallLog) As AlcStatus
        Dim user As User = LineOf(invoke.sessionId)
        If user Is Nothing Then Return SessionUnknown()
        For Each id As ItemId In invoke.content
            If user.CallLog.RemoveAll(Function(e) SameItem(e.itemId, id)) = 0 Then Return Status(7, "No such item")
        Next
        Return Status(0, "OK")
    End Function

    Public Function deleteAllCallLog(ByVal sessionId As String) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        user.CallLog.Clear()
        Return Status(0, "OK")
    End Function
#End Region

#Region "Call recording"
    ' The call being recorded, or Nothing.
    Private Shared Function RecordedCall(ByVal user As User) As PbxCall
        Return user.Calls.Find(Function(c) c.Ref = user.RecordRef)
    End Function

    ' The line's active call, the one a recording can start on.
    Private Shared Function CallToRecord(ByVal user As User) As PbxCall
        Return user.Calls.Find(Function(c) c.State = CallState.active)
    End Function

    ' Records the line's active call.
    Public Function startRecord(ByVal sessionId As String) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        If RecordedCall(user) IsNot Nothing Then Return Status(8, "Already recording")
        If CallToRecord(user) Is Nothing Then Return Status(9, "No active call")
        user.RecordRef = CallToRecord(user).Ref
        user.RecordPaused = False
        Return Status(0, "OK")
    End Function

    Private Function PauseRecording(ByVal sessionId As String, ByVal paused As Boolean) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        If RecordedCall(user) Is Nothing OrElse user.RecordPaused = paused Then Return Status(10, If(paused, "Not recording", "Not paused"))
        user.RecordPaused = paused
        Return Status(0, "OK")
    End Function

    Public Function pauseRecord(ByVal sessionId As String) As AlcStatus
        Return PauseRecording(sessionId, True)
    End Function

    Public Function continueRecord(ByVal sessionId As String) As AlcStatus
        Return PauseRecording(sessionId, False)
    End Function

    ' Ends the recording; this stand-in keeps no recordings, so stop and cancel end it alike.
    Private Function EndRecording(ByVal sessionId As String) As AlcStatus
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then Return SessionUnknown()
        If RecordedCall(user) Is Nothing Then Return Status(10, "Not recording")
        user.RecordRef = 0
        Return Status(0, "OK")
    End Function

    Public Function stopRecord(ByVal sessionId As String) As AlcStatus
        Return EndRecording(sessionId)
    End Function

    Public Function cancelRecord(ByVal sessionId As String) As AlcStatus
        Return EndRecording(sessionId)
    End Function

    Public Function getRecordState(ByVal sessionId As String) As RecordStateResult
        Dim result As New RecordStateResult()
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        result.status = Status(0, "OK")
        If RecordedCall(user) IsNot Nothing Then
            result.state = If(user.RecordPaused, RecordState.inProgressPause, RecordState.inProgress)
        Else
            result.state = If(CallToRecord(user) Is Nothing, RecordState.disable, RecordState.enable)
        End If
        Return result
    End Function

    ' What the recording state allows now.
    Public Function getCallRecordCapabilities(ByVal sessionId As String) As AlcCallRecordCapabilities
        Dim result As New AlcCallRecordCapabilities()
        Dim user As User = LineOf(sessionId)
        If user Is Nothing Then
            result.status = SessionUnknown()
            Return result
        End If
        Dim recording As Boolean = RecordedCall(user) IsNot Nothing
        result.status = Status(0, "OK")
        result.startRecord = Not recording AndAlso CallToRecord(user) IsNot Nothing
        result.stopRecord = recording
        result.pauseRecord = recording AndAlso Not user.RecordPaused
        result.continueRecord = recording AndAlso user.RecordPaused
        result.getRecordState = True
        Return result
    End Function
#End Region
End Class

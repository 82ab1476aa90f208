Imports AocCommon
Imports System.Runtime.InteropServices

''' <summary>
''' One call of an extension. Its state and capabilities follow the PBX's call events
''' (OnCallState, OnCallChange); its commands go to the PBX through the session's XMLServices.
''' CallID is -1 until the PBX's callRef is bound to the item.
''' </summary>
<ComClass(CallItem.ClassId, CallItem.InterfaceId, CallItem.EventsId)> _
Public Class CallItem

#Region " COM GUIDs "
    Friend Const ClassId As String = "1AAE5293-6E2D-44C5-A0E6-F56C907DA73B"
    Friend Const InterfaceId As String = "A9687F95-6823-4E83-841F-33D8F97B6DBD"
    Friend Const EventsId As String = "EB6ABB13-3618-4AA7-98A1-1536E863BA9D"
#End Region

#Region " Enums "
    ''' <summary>
    ''' CallStateNone: not bound to a PBX call yet. CallStateInit: outgoing call being set up
    ''' (PBX init, dialing, ringingOutgoing). CallStateAlerting: incoming call ringing.
    ''' CallStateReOffering: a call coming back to the set (recall, call-back).
    ''' </summary>
    Public Enum aocCallStates
        CallStateNone = 0
        CallStateInit = 1
        CallStateAlerting = 2
        CallStateReOffering = 3
        CallStateConnected = 4
        CallStateOnHold = 5
        CallStateOnHoldForConsultation = 6
        CallStateConsultationConnected = 7
        CallStateConferenced = 8
        callstateCleared = 9
    End Enum

    ''' <summary>
    ''' Bit flags; each value is that of the matching OxoCallCapabilities member.
    ''' </summary>
    <Flags()> _
    Public Enum aocCallCapabilities
        CallAnswer = 1
        CallClear = 2
        CallReconnect = 8
        CallTransfer = 16
        CallConference = 64
        CallGenerateDTMF = 1024
    End Enum
#End Region

    ' Capabilities left when ExtendedFeatures is off
    Private Const BasicCapabilities As Integer = aocCallCapabilities.CallAnswer Or aocCallCapabilities.CallClear Or _
        aocCallCapabilities.CallReconnect Or aocCallCapabilities.CallGenerateDTMF

    Private Shared m_ExtendedFeatures As Boolean = True

    Private m_Session As XMLServices
    Private m_EntryID As String
    Private m_ExtensionEntryID As String
    Private m_Attachment As Attachment
    Private m_State As aocCallStates = aocCallStates.CallStateNone
    Private m_CallID As Long = -1
    Private m_Capabilities As Integer
    Private m_PbxCapabilities As Integer ' last capabilities the PBX gave, as aocCallCapabilities
    Private m_Origin As Integer ' OxoCallOrigin of the last event that carried one
    Private m_Cause As PhoneService.CallCause = PhoneService.CallCause.none
    Private m_OriginalCalledAddress As New Address
    Private m_AcdCall As New AcdCall
    Private m_ConsultCall As CallItem

#Region " Properties "
    ''' <summary>
    ''' Shared by every call. Off, a call offers only answer, clear, reconnect and DTMF.
    ''' </summary>
    Public Shared Property ExtendedFeatures() As Boolean
        Get
            Return m_ExtendedFeatures
        End Get
        Set(ByVal Value As Boolean)
            m_ExtendedFeatures = Value
        End Set
    End Property

    <ComVisible(False)> Public Property Session() As XMLServices
        Get
            Return m_Session
        End Get
        Set(ByVal Value As XMLServices)
            m_Session = Value
        End Set
    End Property

    Public Property EntryID() As String
        Get
            Return m_EntryID
        End Get
        Set(ByVal Value As String)
            m_EntryID = Value
        End Set
    End Property

    Public Property ExtensionEntryID() As String
        Get
            Return m_ExtensionEntryID
        End Get
        Set(ByVal Value As String)
            m_ExtensionEntryID = Value
        End Set
    End Property

    ''' <summary>
    ''' Parent is the owning CallItems, or the main call for a consultation call.
    ''' </summary>
    Public ReadOnly Property Attachment() As Attachment
        Get
            If m_Attachment Is Nothing Then
                m_Attachment = New Attachment
            End If
            Return m_Attachment
        End Get
    End Property

    ''' <summary>
    ''' A held call with a consultation call reads as on hold for consultation, or as
    ''' consultation connected once the consultation call is connected.
    ''' </summary>
    Public ReadOnly Property State() As aocCallStates
        Get
            If m_State = aocCallStates.CallStateOnHold AndAlso m_ConsultCall IsNot Nothing Then
                If m_ConsultCall.State = aocCallStates.CallStateConnected Then
                    Return aocCallStates.CallStateConsultationConnected
                End If
                Return aocCallStates.CallStateOnHoldForConsultation
            End If
            Return m_State
        End Get
    End Property

    ''' <summary>
    ''' The PBX callRef; -1 while not bound.
    ''' </summary>
    Public Property CallID() As Long
        Get
            Return m_CallID
        End Get
        Set(ByVal Value As Long)
            m_CallID = Value
        End Set
    End Property

    ''' <summary>
    ''' aocCallCapabilities bits.
    ''' </summary>
    Public ReadOnly Property Capabilities() As Integer
        Get
            Return m_Capabilities
        End Get
    End Property

    ''' <summary>
    ''' The other party: the number dialled, or the number the PBX gives for the call.
    ''' </summary>
    Public ReadOnly Property OriginalCalledAddress() As Address
        Get
            Return m_OriginalCalledAddress
        End Get
    End Property

    ''' <summary>
    ''' The group call information the PBX gave with the call, if any.
    ''' </summary>
    Public ReadOnly Property AcdCall() As AcdCall
        Get
            Return m_AcdCall
        End Get
    End Property

    Public Property AssociatedConsultationCall() As CallItem
        Get
            Return m_ConsultCall
        End Get
        Set(ByVal Value As CallItem)
            m_ConsultCall = Value
        End Set
    End Property
#End Region

#Region " Commands "
    ''' <summary>
    ''' Makes the call; returns the PBX status code (0 = OK, -1 = no answer). The item stays
    ''' in CallStateNone until the PBX's events bind it.
    ''' </summary>
    Public Function Dial(ByVal dialableAddress As String) As Integer
        Dim invoke As New PhoneService.MakeCallInvoke
        Dim ret As Integer

        m_OriginalCalledAddress.SetNumber(Address.lanralinAddressCallOrigin.OriginOutbound Or Address.lanralinAddressCallOrigin.OriginMakeCall, dialableAddress)
        invoke.callee = dialableAddress
        invoke.mode = PhoneService.CallMode.normal
        ret = StatusCode(m_Session.makeCall(invoke))
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItem.Dial " & dialableAddress & " EntryID: " & m_EntryID & " status: " & ret)
        Return ret
    End Function

    Public Sub Answer()
        Dim invoke As New PhoneService.TakeCallInvoke
        invoke.callRef = m_CallID
        LogStatus("Answer", StatusCode(m_Session.takeCall(invoke)))
    End Sub

    Public Sub Clear()
        Dim invoke As New PhoneService.ClearCallInvoke
        invoke.callRef = m_CallID
        LogStatus("Clear", StatusCode(m_Session.clearCall(invoke)))
    End Sub

    ''' <summary>
    ''' Transfers to the consultation call consultCallID, or with no consultation call
    ''' (consultCallID 0 or -1) transfers the current call; toVoiceMail sends it to voice mail.
    ''' </summary>
    Public Sub Transfer(ByVal toVoiceMail As Boolean, ByVal consultCallID As Long)
        If consultCallID > 0 Then
            Dim invoke As New PhoneService.TransferCallInvoke
            SetCallPair(consultCallID, invoke.activeCall, invoke.heldCall)
            invoke.toVM = toVoiceMail
            LogStatus("Transfer", StatusCode(m_Session.transferCall(invoke)))
        Else
            LogStatus("Transfer", StatusCode(m_Session.transferCurrentCall(toVoiceMail)))
        End If
    End Sub

    Public Sub Conference(ByVal consultCallID As Long)
        Dim invoke As New PhoneService.ConferenceCallInvoke
        SetCallPair(consultCallID, invoke.activeCall, invoke.heldCall)
        LogStatus("Conference", StatusCode(m_Session.conferenceCall(invoke)))
    End Sub

    ''' <summary>
    ''' The PBX sends the digits on the current call.
    ''' </summary>
    Public Sub GenerateDTMFDigits(ByVal digits As String)
        Dim invoke As New PhoneService.SendDTMF
        invoke.number = digits
        LogStatus("GenerateDTMFDigits", StatusCode(m_Session.sendDTMF(invoke)))
    End Sub

    ''' <summary>
    ''' Gives back the capabilities a conference withdrew: the PBX's last ones.
    ''' </summary>
    Public Sub RestoreCallCapabilities()
        m_Capabilities = AllowedCapabilities()
    End Sub
#End Region

#Region " PBX events "
    ''' <summary>
    ''' A CALL_STATE entry for this call; Nothing means the PBX no longer lists it.
    ''' </summary>
    <ComVisible(False)> Public Sub OnCallState(ByVal theCall As PhoneService.Call)
        If theCall Is Nothing Then
            Release()
        Else
            SetParty(theCall.number, theCall.name)
            SetState(theCall.state)
            UpdateCapabilities()
        End If
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItem.OnCallState CallID: " & m_CallID & " State: " & State.ToString)
    End Sub

    ''' <summary>
    ''' A CALL_CHANGED event for this call. Only the fields changeFlag names are taken.
    ''' </summary>
    <ComVisible(False)> Public Sub OnCallChange(ByVal change As PhoneService.callChangedEvent)
        If Not change.callIsPresent Then
            Release()
        Else
            If (change.changeFlag And OxoCallChangeFlag.callChange_origin) <> 0 Then
                m_Origin = change.origin
            End If
            If (change.changeFlag And OxoCallChangeFlag.callChange_number) <> 0 Then
                SetParty(change.number, change.name)
            End If
            If change.acdCalling IsNot Nothing Then
                m_AcdCall.SetFromBase(change.acdCalling)
            End If
            If (change.changeFlag And OxoCallChangeFlag.callChange_capabilities) <> 0 Then
                m_PbxCapabilities = MapCapabilities(change.capabilities)
            End If
            If (change.changeFlag And OxoCallChangeFlag.callChange_state) <> 0 Then
                m_Cause = change.cause
                ' Held for a consultation: the consultation call is the line's call being set up,
                ' the item MakeCall added (not yet or just bound); one that no item of the line
                ' stands for gets its own item
                If change.state = PhoneService.CallState.held AndAlso change.cause = PhoneService.CallCause.consultation AndAlso m_ConsultCall Is Nothing Then
                    If TypeOf Attachment.Parent Is CallItems Then
                        For Each made As CallItem In DirectCast(Attachment.Parent, CallItems)
                            If made IsNot Me AndAlso (made.State = aocCallStates.CallStateNone OrElse made.State = aocCallStates.CallStateInit) Then m_ConsultCall = made
                        Next
                    End If
                    If m_ConsultCall Is Nothing Then
                        m_ConsultCall = New CallItem
                        m_ConsultCall.Session = m_Session
                        m_ConsultCall.ExtensionEntryID = m_ExtensionEntryID
                        m_ConsultCall.Attachment.Parent = Me
                    End If
                End If
                SetState(change.state)
            End If
            UpdateCapabilities()
            If change.isCurrentCall AndAlso TypeOf Attachment.Parent Is CallItems Then
                DirectCast(Attachment.Parent, CallItems).CurrentCallEntryID = m_EntryID
            End If
        End If
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItem.OnCallChange CallID: " & m_CallID & " State: " & State.ToString & " Capabilities: " & m_Capabilities)
    End Sub

    ''' <summary>
    ''' Forces this call (isConsultation False) or its consultation call (True) to released;
    ''' state is the PBX's last state for it (unknown when the PBX no longer lists it).
    ''' </summary>
    <ComVisible(False)> Public Sub CallItem_Released(ByVal isConsultation As Boolean, ByVal state As PhoneService.CallState)
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItem.CallItem_Released CallID: " & m_CallID & " consultation: " & isConsultation & " PBX state: " & state.ToString)
        If isConsultation Then
            If m_ConsultCall IsNot Nothing Then
                m_ConsultCall.Release()
                m_ConsultCall = Nothing
            End If
        Else
            Release()
        End If
    End Sub
#End Region

#Region " Internals "
    Private Sub Release()
        m_State = aocCallStates.callstateCleared
        m_PbxCapabilities = 0
        m_Capabilities = 0
    End Sub

    ''' <summary>
    ''' PBX CallState to aocCallStates; unknown leaves the state as it was.
    ''' </summary>
    Private Sub SetState(ByVal pbxState As PhoneService.CallState)
        Select Case pbxState
            Case PhoneService.CallState.init, PhoneService.CallState.dialing, PhoneService.CallState.ringingOutgoing
                m_State = aocCallStates.CallStateInit
            Case PhoneService.CallState.ringingIncoming
                If m_Cause = PhoneService.CallCause.recall Or m_Cause = PhoneService.CallCause.callBack Then
                    m_State = aocCallStates.CallStateReOffering
                Else
                    m_State = aocCallStates.CallStateAlerting
                End If
            Case PhoneService.CallState.waiting
                ' A waiting call rings at this set when it came in, else it waits at the other end
                If m_Origin = OxoCallOrigin.origin_internal_incoming Or m_Origin = OxoCallOrigin.origin_external_incoming Then
                    m_State = aocCallStates.CallStateAlerting
                Else
                    m_State = aocCallStates.CallStateInit
                End If
            Case PhoneService.CallState.active, PhoneService.CallState.recording
                m_State = aocCallStates.CallStateConnected
            Case PhoneService.CallState.held
                m_State = aocCallStates.CallStateOnHold
            Case PhoneService.CallState.conferenced
                m_State = aocCallStates.CallStateConferenced
            Case PhoneService.CallState.releasing
                m_State = aocCallStates.callstateCleared
                m_PbxCapabilities = 0
        End Select
    End Sub

    Private Sub UpdateCapabilities()
        m_Capabilities = AllowedCapabilities()
        ' A conference withdraws transfer and conference until RestoreCallCapabilities
        If m_State = aocCallStates.CallStateConferenced Then
            m_Capabilities = m_Capabilities And Not (aocCallCapabilities.CallTransfer Or aocCallCapabilities.CallConference)
        End If
    End Sub

    Private Function AllowedCapabilities() As Integer
        If m_ExtendedFeatures Then
            Return m_PbxCapabilities
        End If
        Return m_PbxCapabilities And BasicCapabilities
    End Function

    Private Shared Function MapCapabilities(ByVal oxoCapabilities As Long) As Integer
        Dim caps As Integer = 0
        If (oxoCapabilities And OxoCallCapabilities.call_take) <> 0 Then caps = caps Or aocCallCapabilities.CallAnswer
        If (oxoCapabilities And OxoCallCapabilities.call_clear) <> 0 Then caps = caps Or aocCallCapabilities.CallClear
        If (oxoCapabilities And OxoCallCapabilities.call_reconnect) <> 0 Then caps = caps Or aocCallCapabilities.CallReconnect
        If (oxoCapabilities And OxoCallCapabilities.call_transfer) <> 0 Then caps = caps Or aocCallCapabilities.CallTransfer
        If (oxoCapabilities And OxoCallCapabilities.call_conference) <> 0 Then caps = caps Or aocCallCapabilities.CallConference
        If (oxoCapabilities And OxoCallCapabilities.call_generate_dtmf) <> 0 Then caps = caps Or aocCallCapabilities.CallGenerateDTMF
        Return caps
    End Function

    ''' <summary>
    ''' The other party's number and name; the number is translated with the call's direction
    ''' and internal/external origin.
    ''' </summary>
    Private Sub SetParty(ByVal number As String, ByVal name As String)
        If Not String.IsNullOrEmpty(number) Then
            Dim origin As Address.lanralinAddressCallOrigin
            Select Case m_Origin
                Case OxoCallOrigin.origin_internal_incoming
                    origin = Address.lanralinAddressCallOrigin.OriginInbound Or Address.lanralinAddressCallOrigin.OriginInternal
                Case OxoCallOrigin.origin_external_incoming
                    origin = Address.lanralinAddressCallOrigin.OriginInbound Or Address.lanralinAddressCallOrigin.OriginExternal
                Case OxoCallOrigin.origin_internal_outgoing
                    origin = Address.lanralinAddressCallOrigin.OriginOutbound Or Address.lanralinAddressCallOrigin.OriginInternal
                Case OxoCallOrigin.origin_external_outgoing
                    origin = Address.lanralinAddressCallOrigin.OriginOutbound Or Address.lanralinAddressCallOrigin.OriginExternal
            End Select
            m_OriginalCalledAddress.SetNumber(origin, number)
        End If
        If Not String.IsNullOrEmpty(name) Then
            m_OriginalCalledAddress.Name = name
        End If
    End Sub

    ''' <summary>
    ''' For transfer and conference: the connected one of this call and the consultation call
    ''' is the active call, the other the held call.
    ''' </summary>
    Private Sub SetCallPair(ByVal consultCallID As Long, ByRef activeCall As Long, ByRef heldCall As Long)
        If m_State = aocCallStates.CallStateConnected Then
            activeCall = m_CallID
            heldCall = consultCallID
        Else
            activeCall = consultCallID
            heldCall = m_CallID
        End If
    End Sub

    ''' <summary>
    ''' The status code of a PBX answer: 0 = OK, -1 when there was no answer.
    ''' </summary>
    Private Shared Function StatusCode(ByVal status As PhoneService.AlcStatus) As Integer
        If status Is Nothing Then
            Return -1
        End If
        Return status.code
    End Function

    Private Sub LogStatus(ByVal command As String, ByVal code As Integer)
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItem." & command & " CallID: " & m_CallID & " status: " & code)
    End Sub
#End Region

End Class

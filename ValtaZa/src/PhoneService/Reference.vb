' Declares the data classes exchanged with a SOAP phone service. Each class is a set of public
' fields that XmlSerializer maps to a SOAP-encoded type, named in its SoapTypeAttribute and placed
' in one shared XML namespace. Many classes begin with a sessionId string, and many others begin
' with an AlcStatus. Several of them pair an Integer total with an array. Classes nest by
' reference, so AlcStatus, ItemId and [Call] appear inside many others. No class has methods or
' validation, so whatever a caller puts in a field is serialized as it is.
Namespace PhoneService

    ''' <summary>
    ''' The first SoapTypeAttribute argument is the XML type name written into the encoded message,
    ''' and the second is its namespace. Renaming the VB class leaves the wire name unchanged, but
    ''' editing either string changes what the service receives.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("UserLogin", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class UserLogin
        ''' <summary>
        ''' No field here carries an element attribute, so each field name is used as the element
        ''' name. Renaming a field in any class in this namespace therefore changes the message
        ''' shape.
        ''' </summary>
        Public loginName As String
        Public password As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("RecordStateResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class RecordStateResult
        ''' <summary>
        ''' status reuses the AlcStatus class that most result types in this namespace carry as
        ''' their first field. Code reading any result can check it the same way.
        ''' </summary>
        Public status As AlcStatus
        Public state As RecordState
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcStatus", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcStatus
        ''' <summary>
        ''' code is a value type, so it is always written. An incoming message without it leaves the
        ''' field at 0, which cannot be told apart from a real 0.
        ''' </summary>
        Public code As Integer
        Public label As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcCallRecordCapabilities", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcCallRecordCapabilities
        ''' <summary>
        ''' Each Boolean flag below is always serialized. A flag the caller never set goes out as
        ''' false rather than being left out.
        ''' </summary>
        Public status As AlcStatus
        Public startRecord As Boolean
        Public stopRecord As Boolean
        Public pauseRecord As Boolean
        Public continueRecord As Boolean
        Public getRecordState As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AcdCalling", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AcdCalling
        Public calling As String
        ''' <summary>
        ''' id and time are Long and map to 64-bit integers on the wire. groupNumber is text, so no
        ''' numeric conversion happens on it.
        ''' </summary>
        Public id As Long
        Public groupNumber As String
        Public groupName As String
        Public time As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("callChangedEvent", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class callChangedEvent
        Public sessionId As String
        Public callRef As Long
        Public callIsPresent As Boolean
        Public name As String
        Public callIsRedirect As Boolean
        Public state As CallState
        Public cause As CallCause
        Public number As String
        Public initialCalledNumber As String
        Public initialCalledName As String
        Public origin As Integer
        Public correlator As String
        ''' <summary>
        ''' acdCalling nests a whole AcdCalling instance. Readers must check it for Nothing before
        ''' using calling, groupNumber or the other inner fields.
        ''' </summary>
        Public acdCalling As AcdCalling
        Public isCurrentCall As Boolean
        ''' <summary>
        ''' capabilities and changeFlag are Long values that nothing in this namespace interprets.
        ''' Any bit decoding is left to the code that consumes the event.
        ''' </summary>
        Public capabilities As Long
        Public changeFlag As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("UnansweredCallEvent", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class UnansweredCallEvent
        Public sessionId As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("PersonalAttendantStateEvent", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class PersonalAttendantStateEvent
        Public sessionId As String
        Public personalAttendantState As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NomadeStateEvent", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class NomadeStateEvent
        Public sessionId As String
        Public state As NomadMode
        Public homeNumber As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcStaticState2", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcStaticState2
        Public outOfServicePhysic As Boolean
        Public outOfServiceLogic As Boolean
        Public Extension1 As String
        Public Extension2 As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("PhoneStaticStateEvent2", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class PhoneStaticStateEvent2
        Public sessionId As String
        Public content As AlcStaticState2
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("PhoneStaticStateEvent", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class PhoneStaticStateEvent
        Public sessionId As String
        Public content As AlcStaticState
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcStaticState", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcStaticState
        Public campOnActivated As Boolean
        Public doNotDisturbActivated As Boolean
        ''' <summary>
        ''' forwardState nests an AlcForwardState, which carries its own sessionId in addition to
        ''' the surrounding data.
        ''' </summary>
        Public forwardState As AlcForwardState
        Public locked As Boolean
        Public overflowType As AlcOverflowType
        Public associate As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcForwardState", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcForwardState
        Public sessionId As String
        ''' <summary>
        ''' The brackets only escape the word for VB. The field, and the element it serializes to,
        ''' are named type.
        ''' </summary>
        Public [type] As AlcForwardType
        Public targetNumber As String
        Public duration As Integer
        Public firstName As String
        Public name As String
        Public targetType As AlcForwardTargetType
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallEvent", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallEvent
        Public sessionId As String
        ''' <summary>
        ''' content is an array of the shared [Call] record. It can be Nothing when the message
        ''' holds no entries, so check it before looping.
        ''' </summary>
        Public content As [Call]()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("Call", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class [Call]
        Public callRef As Long
        Public number As String
        Public name As String
        Public state As CallState
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("SetPersonalAttendant", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class SetPersonalAttendant
        Public sessionId As String
        Public internalNumber As String
        Public externalNumber As String
        Public mobileNumber As String
        ''' <summary>
        ''' [operator] is escaped syntax only, and the serialized element is named operator.
        ''' </summary>
        Public [operator] As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("PersonalAttendantResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class PersonalAttendantResult
        ''' <summary>
        ''' The result repeats the three numbers and the operator flag of SetPersonalAttendant, and
        ''' adds an AlcStatus and a state flag. Code can copy these fields across one by one.
        ''' </summary>
        Public status As AlcStatus
        Public personalAttendantState As Boolean
        Public internalNumber As String
        Public externalNumber As String
        Public mobileNumber As String
        Public [operator] As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcPhoneSetProgrammingCapabilities", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcPhoneSetProgrammingCapabilities
        Public associateModification As Boolean
        Public campon As Boolean
        Public cancelForward As Boolean
        Public cancelOverflow As Boolean
        Public clickAndDial As Boolean
        Public doNotDisturb As Boolean
        Public forwardOnBusy As Boolean
        Public forwardOnBusyOrNoAnswer As Boolean
        Public forwardOnNoAnswer As Boolean
        Public immediateForward As Boolean
        ''' <summary>
        ''' The brackets are escaping syntax only, and the member and its element are named lock.
        ''' </summary>
        Public [lock] As Boolean
        Public overflowOnBusy As Boolean
        Public overflowOnBusyOrNoAnswer As Boolean
        Public overflowOnNoAnswer As Boolean
        Public sdk As Boolean
        Public secretCodeModification As Boolean
        Public upk As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("DeviceStatusResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class DeviceStatusResult
        Public status As AlcStatus
        Public deviceState As Integer
        Public deviceCapabilities As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcCallState", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcCallState
        Public status As AlcStatus
        ''' <summary>
        ''' total is a separate Integer and is not derived from calls.Length, so this class does not
        ''' keep the two in step. Index into calls using the array's own length.
        ''' </summary>
        Public total As Integer
        ''' <summary>
        ''' currentCallRef has the same Long type as Call.callRef in the calls array.
        ''' </summary>
        Public currentCallRef As Long
        Public calls As [Call]()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CurrentCallCapabilitiesResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CurrentCallCapabilitiesResult
        Public status As AlcStatus
        Public capabilities As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallInfo", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallInfo
        ''' <summary>
        ''' Pairs one callRef with a Long capabilities value, and CallCapabilitiesResult carries an
        ''' array of these pairs.
        ''' </summary>
        Public callRef As Long
        Public capabilities As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallCapabilitiesResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallCapabilitiesResult
        Public status As AlcStatus
        Public total As Integer
        Public content As CallInfo()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallInfoResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallInfoResult
        Public status As AlcStatus
        Public name As String
        Public callIsRedirect As Boolean
        Public state As CallState
        Public cause As CallCause
        Public number As String
        Public initialCalledNumber As String
        Public initialCalledName As String
        Public origin As Integer
        Public correlator As String
        Public groupName As String
        Public isCurrentCall As Boolean
        Public capabilities As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("GetCallInfo", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class GetCallInfo
        Public sessionId As String
        ''' <summary>
        ''' callRef here is a String, unlike the Long callRef in other classes. A Long reference
        ''' must be converted before sending, so 42 becomes "42".
        ''' </summary>
        Public callRef As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("PickupCall", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class PickupCall
        Public sessionId As String
        Public number As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("DeflectCall", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class DeflectCall
        Public sessionId As String
        Public number As String
        Public callRef As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ReconnectCall", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ReconnectCall
        Public sessionId As String
        ''' <summary>
        ''' activeCall and heldCall form the same Long pair that TransferCallInvoke and
        ''' ConferenceCallInvoke also carry.
        ''' </summary>
        Public activeCall As Long
        Public heldCall As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("BlindTransferCurrentCall", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class BlindTransferCurrentCall
        Public sessionId As String
        Public number As String
        ''' <summary>
        ''' toVM is a Boolean, so it is always sent; leaving it unset sends false.
        ''' </summary>
        Public toVM As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("SendDTMF", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class SendDTMF
        Public sessionId As String
        Public number As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("HoldCallInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class HoldCallInvoke
        Public sessionId As String
        Public callRef As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("TransferCallInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class TransferCallInvoke
        Public sessionId As String
        Public activeCall As Long
        Public heldCall As Long
        Public toVM As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ConferenceCallInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ConferenceCallInvoke
        Public sessionId As String
        Public activeCall As Long
        Public heldCall As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ClearCallInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ClearCallInvoke
        Public sessionId As String
        Public callRef As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("TakeCallInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class TakeCallInvoke
        Public sessionId As String
        Public callRef As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("MakeCallInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class MakeCallInvoke
        Public sessionId As String
        Public callee As String
        Public mode As CallMode
        Public businessCodeOrPIN As String
        Public secretCode As String
        ''' <summary>
        ''' The hexBinary data type makes the serializer write the bytes as hexadecimal text, two
        ''' characters per byte. For example, the bytes &amp;H01 and &amp;HAB become "01AB".
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute(DataType:="hexBinary")> _
        Public associateData As Byte()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("DynamicRoutingResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class DynamicRoutingResult
        Public status As AlcStatus
        ''' <summary>
        ''' The result names this flag vmail, while ActivateDynamicRoutingInvoke calls it toVM. Code
        ''' copying between the two must map the field by hand.
        ''' </summary>
        Public dynamicRoutingState As Boolean
        Public number As String
        ''' <summary>
        ''' delay is an Integer in both the request and the result, so it passes through without
        ''' conversion.
        ''' </summary>
        Public delay As Integer
        Public vmail As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ActivateDynamicRoutingInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ActivateDynamicRoutingInvoke
        Public sessionId As String
        Public toVM As Boolean
        Public number As String
        Public delay As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NomadicStateResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class NomadicStateResult
        Public status As AlcStatus
        Public state As NomadMode
        Public homeNumber As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("Forward", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class Forward
        ''' <summary>
        ''' Forward is never sent on its own here; it travels nested as SetForwardInvoke.feature.
        ''' </summary>
        Public forwardType As ForwardType
        Public onVM As Boolean
        Public number As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("SetForwardInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class SetForwardInvoke
        Public sessionId As String
        Public feature As Forward
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("PhoneBookElt", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class PhoneBookElt
        Public dirNumber As String
        Public firstName As String
        Public lastName As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("PhoneBookResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class PhoneBookResult
        Public status As AlcStatus
        ''' <summary>
        ''' As in other results, total and content are separate fields, and nothing here ties total
        ''' to content.Length.
        ''' </summary>
        Public total As Integer
        Public content As PhoneBookElt()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("Selector", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class Selector
        Public name As String
        ''' <summary>
        ''' index and nbItems are value types, so a Selector created without setting them sends 0
        ''' for both.
        ''' </summary>
        Public index As Integer
        Public nbItems As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("GetPhoneBookInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class GetPhoneBookInvoke
        Public sessionId As String
        Public selector As Selector
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("OldKey", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class OldKey
        ''' <summary>
        ''' OldKey wraps only an itemId, unlike ModifiedKey and NewKey which add a position and a
        ''' label.
        ''' </summary>
        Public itemId As ItemId
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ItemId", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ItemId
        ''' <summary>
        ''' ItemId has no Equals override, so Equals and Is compare object identity. To test whether
        ''' two ItemIds name the same item, compare timeId and diffId.
        ''' </summary>
        Public timeId As Long
        Public diffId As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("DeleteSDK", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class DeleteSDK
        Public sessionId As String
        Public elt As OldKey
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ModifiedKey", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ModifiedKey
        Public position As Integer
        ''' <summary>
        ''' ModifiedKey carries both itemId and repId. NewKey has only repId and no itemId.
        ''' </summary>
        Public itemId As ItemId
        Public repId As ItemId
        Public label As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("SetSDK", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class SetSDK
        Public sessionId As String
        Public elt As ModifiedKey
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NewKey", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class NewKey
        Public position As Integer
        Public repId As ItemId
        Public label As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CreateSDK", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CreateSDK
        Public sessionId As String
        Public elt As NewKey
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("RepertoryElt", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class RepertoryElt
        Public itemId As ItemId
        Public name As String
        Public firstName As String
        Public number As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("Key", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class Key
        Public position As Integer
        Public itemId As ItemId
        Public label As String
        ''' <summary>
        ''' repElt nests a full RepertoryElt, so a Key holds two ItemIds: its own itemId and
        ''' repElt.itemId.
        ''' </summary>
        Public repElt As RepertoryElt
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("SDKResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class SDKResult
        Public status As AlcStatus
        Public total As Integer
        Public content As Key()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NotifyCallLogOptions", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class NotifyCallLogOptions
        ''' <summary>
        ''' The six options are all Booleans that are always serialized, so every flag the caller
        ''' leaves unset is sent as false.
        ''' </summary>
        Public notify As Boolean
        Public incoming As Boolean
        Public outgoing As Boolean
        Public internal As Boolean
        Public external As Boolean
        Public unanswered As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NotifyCallLog", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class NotifyCallLog
        Public sessionId As String
        Public eMailAddress As String
        Public options As NotifyCallLogOptions
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("DeleteCallLog", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class DeleteCallLog
        Public sessionId As String
        ''' <summary>
        ''' content lists ItemId keys to remove, and an empty array still produces a valid message.
        ''' </summary>
        Public content As ItemId()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ItemMod", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ItemMod
        Public id As ItemId
        ''' <summary>
        ''' Each ItemMod pairs one ItemId with an ack flag, so ModifyCallLog sends one flag per
        ''' item.
        ''' </summary>
        Public ack As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ModifyCallLog", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ModifyCallLog
        Public sessionId As String
        Public content As ItemMod()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NbUCallResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class NbUCallResult
        Public status As AlcStatus
        Public nbUCall As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallType", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallType
        Public incoming As Boolean
        Public external As Boolean
        Public redirected As Boolean
        Public answered As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("TypedNumber", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class TypedNumber
        Public number As String
        Public [type] As NumberType
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallLogElt", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallLogElt
        Public itemId As ItemId
        Public dirNumber As String
        ''' <summary>
        ''' corrNumber and initialNumber use TypedNumber, pairing the number text with a [type]
        ''' value. newDestNumber, by contrast, is a bare String.
        ''' </summary>
        Public corrNumber As TypedNumber
        Public corrName As String
        Public corrFirstName As String
        Public initialNumber As TypedNumber
        Public newDestNumber As String
        Public calltype As CallType
        ''' <summary>
        ''' The three date fields are Strings, not DateTime. The serializer does not parse them, so
        ''' callers must parse the text themselves.
        ''' </summary>
        Public dateOfBegin As String
        Public dateOfConvers As String
        Public dateOfEnd As String
        Public cause As CallCause
        Public acknowledged As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallLogResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallLogResult
        Public status As AlcStatus
        Public total As Integer
        Public content As CallLogElt()
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("CallLogSelector", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class CallLogSelector
        Public index As Integer
        Public nbItems As Integer
        ''' <summary>
        ''' filterActivated is an Integer, not a Boolean, and it is sent as whatever number the
        ''' caller sets.
        ''' </summary>
        Public filterActivated As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("GetCallLogInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class GetCallLogInvoke
        Public sessionId As String
        Public selector As CallLogSelector
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NomadLogin", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class NomadLogin
        Public sessionId As String
        ''' <summary>
        ''' mode uses the same NomadMode type as NomadicStateResult and NomadeStateEvent.
        ''' </summary>
        Public mode As NomadMode
        Public homeNumber As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ChangePassword", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class ChangePassword
        Public sessionId As String
        Public oldPassword As String
        Public newPassword As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcTelephonyCapabilities", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcTelephonyCapabilities
        Public status As AlcStatus
        Public makeCall As Boolean
        Public makePrivateCall As Boolean
        Public makeBusinessCall As Boolean
        ''' <summary>
        ''' Field names are the element names, so makecorrelatorCall and transfertCurrentCall must
        ''' stay spelled exactly as they are.
        ''' </summary>
        Public makecorrelatorCall As Boolean
        Public sendAssociateData As Boolean
        Public takeCall As Boolean
        Public takeCurrentCall As Boolean
        Public holdCall As Boolean
        Public holdCurrentCall As Boolean
        Public clearCall As Boolean
        Public clearCurrentCall As Boolean
        Public conferenceCall As Boolean
        Public conferenceCurrentCall As Boolean
        Public transferCall As Boolean
        Public transfertCurrentCall As Boolean
        Public sendDTMF As Boolean
        Public getCurrentCallInfo As Boolean
        Public getCallState As Boolean
        Public reconnectCall As Boolean
        Public invokeCallBackDuringCall As Boolean
        Public blindTransferCurrentCall As Boolean
        Public invokeIntrudeDuringCall As Boolean
        Public deflectCall As Boolean
        Public pickupCall As Boolean
        Public groupPickup As Boolean
        Public getCallInfo As Boolean
        Public getCurrentCallCapabilities As Boolean
        Public getCallCapabilities As Boolean
        Public getDeviceStatus As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcPhoneCapabilities", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcPhoneCapabilities
        Public status As AlcStatus
        Public events As Boolean
        Public nomadic As Boolean
        Public telephony As Boolean
        Public callRecord As Boolean
        Public callLog As Boolean
        Public repertory As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("SubscribeInvoke", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class SubscribeInvoke
        Public sessionId As String
        ''' <summary>
        ''' subscribeId is a Long, so it maps to a 64-bit value on the wire.
        ''' </summary>
        Public subscribeId As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AlcLogonResult", "http://xmlapi.lormevan.com/phone/types")> _
    Public Class AlcLogonResult
        Public status As AlcStatus
        Public sessionId As String
        Public userName As String
        Public name As String
        Public firstName As String
        Public lineNumber As String
        Public newAddress As String
        ''' <summary>
        ''' newPort is a Long, while newAddress is text; a caller that needs an Integer port must
        ''' convert it.
        ''' </summary>
        Public newPort As Long
    End Class

End Namespace

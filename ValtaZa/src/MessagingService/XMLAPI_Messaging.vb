' Declares the data classes exchanged with a SOAP messaging service, each mapped by
' SoapTypeAttribute to an encoded type name in one shared types namespace for SOAP-encoded XML
' serialization. IMResult is the common base for operation replies: it carries an IMCommands flag
' set and a state value, and eight subclasses add their own payload such as a session id, a URL
' list, per-key outcomes or a position. Several classes (SetMailBoxInvoke, NotifyVoiceMail,
' ModifyVoiceMail, MailBoxStateEvent, MailNotifEvent, SubscribeInvoke) pair a sessionId string
' with their own values. Every member is a public field and no class holds logic, so the
' serializer alone reads and fills them.
Imports System.Xml
Imports System.Xml.Serialization

Namespace MessagingService

    ''' <summary>
    ''' Extends IMResult with a sessionId string; it is one of the types named by SoapInclude on
    ''' IMResult, which is what lets it travel where an IMResult is declared.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcSessionResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class AlcSessionResult
        Inherits ValtaZa.MessagingService.IMResult

        Public sessionId As String
    End Class

    ''' <summary>
    ''' Each SoapInclude registers one subclass so SOAP-encoded serialization can write or read it
    ''' through a member typed IMResult; the list holds all eight subclasses declared in this file,
    ''' and a subclass added without its own SoapInclude is refused by the serializer as an
    ''' unexpected type.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("IMResult", "http://xmlapi.lormevan.com/messaging/types"), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.IMFastBackwardResult)), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.IMFastForwardResult)), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.IMGetResult)), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.IMForwardNoHeaderResult)), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.IMPlayResult)), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.AlcSessionResult)), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.IMPauseResult)), System.Xml.Serialization.SoapInclude(GetType(ValtaZa.MessagingService.IMSendResult))> _
    Public Class IMResult
        ''' <summary>
        ''' commands and state are the only members every result shares, so code holding an IMResult
        ''' reference can read them without knowing the concrete subclass.
        ''' </summary>
        Public commands As ValtaZa.MessagingService.IMCommands
        Public state As ValtaZa.MessagingService.IMState
    End Class

    ''' <summary>
    ''' A plain set of independent flags, one per command name; a new instance starts with all of
    ''' them False, and nothing ties one flag to another.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("IMCommands", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMCommands
        Public abort As Boolean
        Public append As Boolean
        Public callback As Boolean
        Public cancel As Boolean
        Public dial As Boolean
        Public forward As Boolean
        Public getDraft As Boolean
        Public hangup As Boolean
        Public login As Boolean
        Public logout As Boolean
        Public pause As Boolean
        Public play As Boolean
        Public record As Boolean
        Public send As Boolean
        ''' <summary>
        ''' Brackets are needed because Stop is a Visual Basic keyword; the member is still named
        ''' stop for serialization.
        ''' </summary>
        Public [stop] As Boolean
        Public fastforward As Boolean
        Public fastbackward As Boolean
        Public forwardNoHeader As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("SetMailBoxInvoke", "http://xmlapi.lormevan.com/messaging/types")> _
       Public Class SetMailBoxInvoke
        Public sessionId As String
        Public mode As ValtaZa.MessagingService.MailBoxMode
    End Class

    ''' <summary>
    ''' Unlike the IMResult subclasses, this reply carries no commands or state; its outcome is
    ''' reported through the AlcStatus code and label instead.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("GetMailBoxResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class GetMailBoxResult
        Public status As ValtaZa.MessagingService.AlcStatus
        Public mbxNumber As Integer
        Public mode As ValtaZa.MessagingService.MailBoxMode
    End Class

    ''' <summary>
    ''' Stores a numeric code with a text label and does no interpretation of either.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcStatus", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class AlcStatus
        Public code As Integer
        Public label As String
    End Class

    ''' <summary>
    ''' Four independent switches that default to False; NotifyVoiceMail embeds one instance through
    ''' its options field.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("NotifyVoiceMailOptions", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class NotifyVoiceMailOptions
        Public notify As Boolean
        Public url As Boolean
        Public attachment As Boolean
        Public autodelete As Boolean
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("NotifyVoiceMail", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class NotifyVoiceMail
        Public sessionId As String
        Public eMailAddress As String
        Public options As ValtaZa.MessagingService.NotifyVoiceMailOptions
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("ModifyVoiceMail", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class ModifyVoiceMail
        Public sessionId As String
        Public itemId As String
        Public newState As ValtaZa.MessagingService.ChangeVoiceMailState
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("MailBoxStateEvent", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class MailBoxStateEvent
        Public sessionId As String
        Public mailboxState As ValtaZa.MessagingService.IMState
    End Class

    ''' <summary>
    ''' Three separate Integer counts for one session; any count left unset stays 0.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("MailNotifEvent", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class MailNotifEvent
        Public sessionId As String
        Public nbVmail As Integer
        Public nbFax As Integer
        Public nbText As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMMsgHeader", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMMsgHeader
        Public callable As Boolean
        ''' <summary>
        ''' Bracketed because Date is a Visual Basic keyword; as a value type it cannot be Nothing,
        ''' so when no value is supplied it stays at Date.MinValue, and expiration behaves the same
        ''' way.
        ''' </summary>
        Public [date] As Date
        Public expiration As Date
        Public forwardable As Boolean
        Public from As String
        Public length As Integer
        Public msgId As String
        Public name As String
        Public priority As ValtaZa.MessagingService.IMMsgPriority
        Public replyAllowed As Boolean
        Public sensitivity As ValtaZa.MessagingService.IMMsgSensitivity
        Public subject As String
        Public type As ValtaZa.MessagingService.IMMsgType
        Public unRead As Boolean
        Public callType As ValtaZa.MessagingService.VMCallType
    End Class

    ''' <summary>
    ''' Pairs a new and a total count for each of email, fax and voice; all six are plain Integers
    ''' that stay 0 unless set.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("IMMsgCounters", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMMsgCounters
        Public newEmail As Integer
        Public newFax As Integer
        Public newVoice As Integer
        Public totalEmail As Integer
        Public totalFax As Integer
        Public totalVoice As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMSendHeaders", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMSendHeaders
        Public priority As ValtaZa.MessagingService.IMMsgPriority
        Public readReceipt As Boolean
        Public sensitivity As ValtaZa.MessagingService.IMMsgSensitivity
        Public subject As String
    End Class

    ''' <summary>
    ''' Holds four address strings and a key side by side; the class does not require any particular
    ''' one to be filled, so callers set whichever fields the call needs.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("IMDestination", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMDestination
        Public emailAddress As String
        Public key As String
        Public mailboxNumber As String
        Public vpimAddress As String
    End Class

    ''' <summary>
    ''' One Boolean per feature name, all False on a new instance; several names such as play,
    ''' pause, record and fastforward also appear in IMCommands, but the two classes are separate
    ''' with no code linking them.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("IMCapabilities", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMCapabilities
        Public play As Boolean
        Public playOffsetAbsolute As Boolean
        Public playOffsetRelative As Boolean
        Public pause As Boolean
        Public record As Boolean
        Public recordInterruptible As Boolean
        Public hangup As Boolean
        Public forward As Boolean
        Public append As Boolean
        Public list As Boolean
        Public delete As Boolean
        ''' <summary>
        ''' Bracketed because Get is a Visual Basic keyword; the serialized member name stays get.
        ''' </summary>
        Public [get] As Boolean
        Public getDraft As Boolean
        Public nonBlockingDial As Boolean
        Public dialInterruptible As Boolean
        Public callBack As Boolean
        Public nonBlockingCallBack As Boolean
        Public callBackInterruptible As Boolean
        Public nomadic As Boolean
        Public events As Boolean
        Public sendByMailboxNumber As Boolean
        Public sendByVpimAddress As Boolean
        Public sendByEmail As Boolean
        Public msgVoice As Boolean
        Public msgFax As Boolean
        Public msgEmail As Boolean
        Public msgNotifications As Boolean
        Public fastforward As Boolean
        Public fastbackward As Boolean
        Public forwardNoHeader As Boolean
        Public modifyVoiceMail As Boolean
        Public notifyVoiceMail As Boolean
        Public getMailBox As Boolean
        Public setMailBox As Boolean
    End Class

    ''' <summary>
    ''' subscribeId is a 64-bit Long; SupervisionService declares a class with the same name and
    ''' fields, but the two are distinct types in different namespaces, so one cannot be passed
    ''' where the other is expected.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("SubscribeInvoke", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class SubscribeInvoke
        Public sessionId As String
        Public subscribeId As Long
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMForwardNoHeaderResultItem", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMForwardNoHeaderResultItem
        Public cause As ValtaZa.MessagingService.IMForwardNoHeaderResultCause
        Public key As String
    End Class

    ''' <summary>
    ''' Pairs a key string with an outcome cause; IMSendResult returns arrays of these.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("IMSendResultItem", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMSendResultItem
        Public cause As ValtaZa.MessagingService.IMSendResultCause
        Public key As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMGetResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMGetResult
        Inherits ValtaZa.MessagingService.IMResult
        ''' <summary>
        ''' The array may be Nothing when the reply holds no URLs, so check it before reading its
        ''' Length.
        ''' </summary>
        Public urls() As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMForwardNoHeaderResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMForwardNoHeaderResult
        Inherits ValtaZa.MessagingService.IMResult
        ''' <summary>
        ''' Two separate arrays of per-key outcomes; either may be Nothing, and the item type
        ''' differs from the one in IMSendResult even though both hold a cause and a key.
        ''' </summary>
        Public destinations() As ValtaZa.MessagingService.IMForwardNoHeaderResultItem
        Public embeddedDestinations() As ValtaZa.MessagingService.IMForwardNoHeaderResultItem
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMSendResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMSendResult
        Inherits ValtaZa.MessagingService.IMResult
        Public destinations() As ValtaZa.MessagingService.IMSendResultItem
        Public embeddedDestinations() As ValtaZa.MessagingService.IMSendResultItem
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMPauseResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMPauseResult
        Inherits ValtaZa.MessagingService.IMResult
        ''' <summary>
        ''' position is declared separately here and in the three classes below rather than in
        ''' IMResult, so code must cast to the concrete subclass to read it.
        ''' </summary>
        Public position As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMFastBackwardResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMFastBackwardResult
        Inherits ValtaZa.MessagingService.IMResult
        Public position As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMFastForwardResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMFastForwardResult
        Inherits ValtaZa.MessagingService.IMResult
        Public position As Integer
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("IMPlayResult", "http://xmlapi.lormevan.com/messaging/types")> _
    Public Class IMPlayResult
        Inherits ValtaZa.MessagingService.IMResult
        Public position As Integer
    End Class

End Namespace

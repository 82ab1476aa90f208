' Declares the enumerations exchanged with the messaging web service. Each one carries
' SoapTypeAttribute, so SOAP-encoded serialization emits it under the given type name in the
' messaging types namespace. No member sets an explicit value, so each takes its position counted
' from zero. The serializer writes member names, while any integer cast or stored number depends
' on declaration order.
Option Strict On
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MessagingService
    
    ''' <summary>
    ''' Member names, not numbers, go on the wire. Renaming a member such as simple, or changing its
    ''' case, changes the text the service must accept.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("MailBoxMode", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum MailBoxMode
        
        simple

        record
        
        guest

        none
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("VMCallType", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum VMCallType
        
        [internal]
        
        external
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("ChangeVoiceMailState", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum ChangeVoiceMailState
        
        ''' <summary>
        ''' The brackets only let the keyword New serve as a name; the serialized value stays new.
        ''' </summary>
        [new]
        
        read
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("IMState", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum IMState
        
        UNLOGGED
        
        LOGGED
        
        DIAL
        
        SESSION
        
        PLAY
        
        PLAY_PAUSED
        
        CALLBACK
        
        RECORD
        
        RECORD_IDLE
        
        REC_PAUSED
        
        PLAYREC
        
        PLAYREC_PAUSED
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("IMSendResultCause", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum IMSendResultCause
        
        DND
        
        FULL
        
        UNKNOWN
        
        SMTP
        
        DUPLICATE
        
        OTHER
        
        [PARTIAL]
    End Enum
    
    ''' <summary>
    ''' This enum has the same members in the same order as IMSendResultCause, but it is a separate
    ''' type with its own SOAP name. Converting between the two needs a cast or a parse by name.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("IMForwardNoHeaderResultCause", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum IMForwardNoHeaderResultCause
        
        DND
        
        FULL
        
        UNKNOWN
        
        SMTP
        
        DUPLICATE
        
        OTHER
        
        [PARTIAL]
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("IMMsgType", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum IMMsgType
        
        VOICE
        
        FAX
        
        EMAIL
        
        RECORDONLINE
        
        TEXT
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("IMMsgSensitivity", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum IMMsgSensitivity
        
        [PUBLIC]
        
        ORGANIZATION
        
        [PRIVATE]
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("IMMsgPriority", "http://xmlapi.lormevan.com/messaging/types")>  _
    Public Enum IMMsgPriority
        
        LOW
        
        NORMAL
        
        HIGH
    End Enum
    
End Namespace

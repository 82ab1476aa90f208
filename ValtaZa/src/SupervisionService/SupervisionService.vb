' Declares the enumerations of the supervision service types. Unlike the messaging, Oxo and phone
' types, these use XmlTypeAttribute, which sets the XML type namespace for literal serialization.
' Members serialize by name and have implicit values counted from zero. AlcForwardTargetType keeps
' the four targets of the other services at the same positions and adds five more, numbered 4 to
' 8.
Option Strict On
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SupervisionService
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")>  _
    Public Enum AlcForwardType
        
        NO_FORWARD
        
        IMMEDIATE
        
        ON_BUSY
        
        ON_NO_ANSWER
    End Enum
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")>  _
    Public Enum NomadMode
        
        privatePhone
        
        local
    End Enum

    ''' <summary>
    ''' Nomad mode as the devices test it: activated is the nomad mode on another phone.
    ''' </summary>
    Public Enum XmlNomadMode
        ''' <summary>
        ''' activated is 0, the same number as NomadMode.privatePhone, so a NomadMode value cast to
        ''' XmlNomadMode is activated only when it is privatePhone. Unlike its neighbours, this enum
        ''' carries no XmlTypeAttribute.
        ''' </summary>
        activated = NomadMode.privatePhone
    End Enum
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")>  _
    Public Enum AlcOverflowType
        
        NO_OVERFLOW
    End Enum
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")>  _
    Public Enum AlcForwardTargetType
        
        NONE
        
        NUMBER
        
        VOICE_MAIL
        
        TEXT_MESSAGE
        
        OFFICE_NUMBER
        
        HOME_NUMBER
        
        MOBILE_NUMBER
        
        OTHER_NUMBER
        
        PA
    End Enum
    
    ''' <summary>
    ''' NONE is 0, so an unset device status reads as NONE rather than as ADDED, DELETED or
    ''' MODIFIED.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")>  _
    Public Enum AlcDeviceStatus
        
        NONE
        
        ADDED
        
        DELETED
        
        MODIFIED
    End Enum
    
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")>  _
    Public Enum CallState
        
        init
        
        dialing
        
        ringingIncoming
        
        ringingOutgoing
        
        active
        
        held
        
        conferenced
        
        recording
        
        waiting
        
        releasing
        
        unknown
    End Enum
    
End Namespace

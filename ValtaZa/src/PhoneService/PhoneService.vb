' Declares the enumerations of the phone service types, each mapped by SoapTypeAttribute to a SOAP
' type in the phone types namespace. The first member of each enum has value 0, so a field that
' was never set reads as that member, for example cancelForward for ForwardType or none for
' CallCause. AlcForwardTargetType, AlcForwardType and AlcOverflowType repeat the Oxo service enums
' by name. They are still separate types with their own namespace, so values move between them
' only through a cast or by name.
Option Strict On
Option Explicit On 

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PhoneService
    
    <System.Xml.Serialization.SoapTypeAttribute("CallMode", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum CallMode
        
        normal
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("NomadMode", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum NomadMode
        
        privatePhone
        
        local
    End Enum
    
    ''' <summary>
    ''' Values run by position from none at 0 to singleStepTransfer at 30. Inserting a member in the
    ''' middle shifts every later number but leaves the serialized names unchanged.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("CallCause", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum CallCause
        
        none
        
        busy
        
        destNotObtainable
        
        dnd
        
        maintenance
        
        notAnswered
        
        overflow
        
        pickupIncoming
        
        pickupOutgoing
        
        pickupVictim
        
        redirectedIncoming
        
        redirectedOutgoing
        
        redirectedTo
        
        transfer
        
        trunksBusy
        
        blocked
        
        newCall
        
        recall
        
        makecall
        
        callBack
        
        callCancelled
        
        forwardAlways
        
        forwardBusy
        
        forwardNoAnswer
        
        forward
        
        campOn
        
        incompatibleDestination
        
        redirected
        
        consultation
        
        singleStepConference
        
        singleStepTransfer
    End Enum
    
    ''' <summary>
    ''' The members and their order match SupervisionService.CallState, so the numbers line up; for
    ''' example, active is 4 in both.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("CallState", "http://xmlapi.lormevan.com/phone/types")>  _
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
    
    <System.Xml.Serialization.SoapTypeAttribute("ForwardType", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum ForwardType
        
        cancelForward
        
        immediate

        onBusy
       
    End Enum
    
    ''' <summary>
    ''' group takes value 3 between secretary and associate, so voiceMail is 5 and voiceMailConsult
    ''' is 6.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("NumberType", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum NumberType

        none

        boss
        
        secretary
        
        group
        
        associate
        
        voiceMail
        
        voiceMailConsult
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("RecordState", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum RecordState
        
        enable
        
        disable
        
        inProgress
        
        inProgressPause
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("AlcForwardTargetType", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum AlcForwardTargetType
        
        NONE
        
        NUMBER
        
        VOICE_MAIL
        
        TEXT_MESSAGE
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("AlcForwardType", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum AlcForwardType
        
        NO_FORWARD
        
        IMMEDIATE
        
        ON_BUSY
        
        ON_NO_ANSWER
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("AlcOverflowType", "http://xmlapi.lormevan.com/phone/types")>  _
    Public Enum AlcOverflowType
        
        NO_OVERFLOW
    End Enum

End Namespace

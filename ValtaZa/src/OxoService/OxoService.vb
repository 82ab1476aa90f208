' Declares the enumerations of the Oxo service types, each mapped by SoapTypeAttribute to a SOAP
' type name in the oxo types namespace. Members carry implicit values counted from zero in
' declaration order, and the serializer writes their names. Reordering changes the stored numbers,
' while renaming changes the wire text.
Option Strict On
Option Explicit On

Imports System
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace OxoService
    
    <System.Xml.Serialization.SoapTypeAttribute("AlcForwardTargetType", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum AlcForwardTargetType
        
        NONE
        
        NUMBER
        
        VOICE_MAIL
        
        TEXT_MESSAGE
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("AlcForwardType", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum AlcForwardType
        
        NO_FORWARD
        
        IMMEDIATE
        
        ON_BUSY
        
        ON_NO_ANSWER
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("AlcLicenseResultInfo", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum AlcLicenseResultInfo
        
        OK
        
        NOLICENSEAVAILABLE
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("AlcLicenseType", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum AlcLicenseType
        
        NORMAL
        
        TRYANDBUY
    End Enum
    
    ''' <summary>
    ''' NO_OVERFLOW is the only member, so it is also the default value 0.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcOverflowType", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum AlcOverflowType
        
        NO_OVERFLOW
    End Enum
    
    ''' <summary>
    ''' OPERATOR is bracketed because Operator is a Visual Basic keyword; it still serializes as
    ''' OPERATOR.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcProfileType", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum AlcProfileType
        
        BASIC
        
        PRO
        
        TEAM
        
        [OPERATOR]
    End Enum
    
    <System.Xml.Serialization.SoapTypeAttribute("NomadicMode", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum NomadicMode
        
        PRIVATE_PHONE
        
        LOCAL
    End Enum
    
    ''' <summary>
    ''' Despite FlagsAttribute, the members take implicit values 0 to 4, so SITE_MONOSITE is 0 and
    ''' SITE_LOCAL is 4. An And test against SITE_MONOSITE yields 0 for any value, so it has to be
    ''' compared with = instead.
    ''' </summary>
    <System.FlagsAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute("SiteTypeFlags", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum SiteTypeFlags
        
        SITE_MONOSITE
        
        SITE_STANDALONE
        
        SITE_REFERENCE
        
        SITE_SECONDARY
        
        SITE_LOCAL
    End Enum
    
    <System.FlagsAttribute(),  _
     System.Xml.Serialization.SoapTypeAttribute("TopologyType", "xmlapi.lormevan.com/oxo/types")>  _
    Public Enum TopologyType
        
        TOPOLOGY_MONOSITE
        
        TOPOLOGY_MULTISITE
    End Enum
    
End Namespace

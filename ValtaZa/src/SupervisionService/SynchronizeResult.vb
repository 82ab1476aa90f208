' Holds the answer to a synchronize request: a status, an array of supervision records whose items
' are named Supervisions in the XML, and an array of devices. Both arrays are written as nil when
' Nothing. The supervision records are the kind of input that Device.UpdateDevice reads.
Option Strict On
Option Explicit On


Imports System.Xml.Serialization


Namespace SupervisionService
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
Public Class SynchronizeResult

    <System.Xml.Serialization.XmlElementAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public status As AlcStatus

    <System.Xml.Serialization.XmlArrayAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified, isNullable:=true),  _
     System.Xml.Serialization.XmlArrayItemAttribute("Supervisions", [Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public supervisions() As Supervision

    <System.Xml.Serialization.XmlArrayAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified, isNullable:=true),  _
     System.Xml.Serialization.XmlArrayItemAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified)>  _
    Public Devices() As Device 

End Class

End Namespace

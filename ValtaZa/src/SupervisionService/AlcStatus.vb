' Carries a status as a numeric code and a text label, serialized as unqualified XML elements in
' the service's types namespace. The label may be written as nil.
Option Strict On
Option Explicit On


Imports System.Xml.Serialization

Namespace SupervisionService

<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
Public Class AlcStatus

    <System.Xml.Serialization.XmlElementAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public code As Integer

    <System.Xml.Serialization.XmlElementAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified, isNullable:=true)> _
    Public label As String

End Class

End Namespace

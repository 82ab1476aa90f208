' Holds the answer to a supervise request: a status plus arrays of site numbers and line strings.
' Each array element is written as nil when the array is Nothing, while its items may not be nil.
' All elements are unqualified in the service's types namespace.
Option Strict On
Option Explicit On


Imports System.Xml.Serialization

Namespace SupervisionService
<System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
Public Class SuperviseResult

    <System.Xml.Serialization.XmlElementAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified)> _
    Public status As AlcStatus

    <System.Xml.Serialization.XmlArrayAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified, isNullable:=true), _
     System.Xml.Serialization.XmlArrayItemAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified, isNullable:=false)> _
    Public sites() As Integer

    <System.Xml.Serialization.XmlArrayAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified, isNullable:=true), _
     System.Xml.Serialization.XmlArrayItemAttribute([Form]:=System.Xml.Schema.XmlSchemaForm.Unqualified, isNullable:=false)> _
    Public lines() As String

End Class

End Namespace

Imports System.Xml

' Stand-in for the network, node and user objects of the Central Services client library. Their
' properties are the attributes of the data file's <node> and <user> elements, read by name.

' The network: the nodes of one read of the data file.
Public Class CSNetwork

    Private m_Nodes As ArrayList

    Friend Sub New(ByVal nodes As ArrayList)
        m_Nodes = nodes
    End Sub

    Public Function getNodes(ByRef nodes() As CSNode) As Integer
        nodes = CType(m_Nodes.ToArray(GetType(CSNode)), CSNode())
        Return 0
    End Function

End Class

' One PBX node: a <node> element with its <language> and <user> children.
Public Class CSNode

    Friend Element As XmlElement

    Friend Sub New()
    End Sub

    Friend ReadOnly Property Guid() As String
        Get
            Return Element.GetAttribute("Guid")
        End Get
    End Property

    ' SiteType bit 8
    Friend ReadOnly Property IsLocal() As Boolean
        Get
            Return (CInt(Element.GetAttribute("SiteType")) And 8) <> 0
        End Get
    End Property

    Public Function ReadPropertyString(ByVal name As String, ByRef value As String, ByRef propRead As Integer) As Integer
        Return Properties.Read(Element, name, value, propRead)
    End Function

    Public Function ReadPropertyInt(ByVal name As String, ByRef value As Integer, ByRef propRead As Integer) As Integer
        Dim s As String = Nothing
        Properties.Read(Element, name, s, propRead)
        If propRead <> 0 Then value = CInt(s)
        Return 0
    End Function

    Public Function GetAvailableLanguages(ByRef languages() As String) As Integer
        Dim list As XmlNodeList = Element.SelectNodes("language")
        ReDim languages(list.Count - 1)
        For i As Integer = 0 To list.Count - 1
            languages(i) = list(i).InnerText
        Next
        Return 0
    End Function

    Public Function GetShortUsers(ByRef users() As CSShortUser) As Integer
        Dim list As XmlNodeList = Element.SelectNodes("user")
        ReDim users(list.Count - 1)
        For i As Integer = 0 To list.Count - 1
            users(i) = New CSShortUser(CType(list(i), XmlElement))
        Next
        Return 0
    End Function

End Class

' One user of a node: a <user> element.
Public Class CSShortUser

    Private m_Element As XmlElement

    Friend Sub New(ByVal el As XmlElement)
        m_Element = el
    End Sub

    Public Function ReadPropertyString(ByVal name As String, ByRef value As String, ByRef propRead As Integer) As Integer
        Return Properties.Read(m_Element, name, value, propRead)
    End Function

End Class

' Carries the Guid of the node added or deleted.
Public Class NodeEventArgs
    Inherits EventArgs

    Public m_nodeGuid As String

    Friend Sub New(ByVal nodeGuid As String)
        m_nodeGuid = nodeGuid
    End Sub

End Class

Friend Module Properties

    ' A property is the attribute of that name. propRead is 1 when it is there, else 0 and value
    ' is left as it was.
    Friend Function Read(ByVal el As XmlElement, ByVal name As String, ByRef value As String, ByRef propRead As Integer) As Integer
        propRead = 0
        If el.HasAttribute(name) Then
            value = el.GetAttribute(name)
            propRead = 1
        End If
        Return 0
    End Function

End Module

' Replacement for the SoapEnvelope class of WSE 2.0 (Microsoft.Web.Services2): an XmlDocument
' holding one SOAP 1.1 envelope, its Body element, and the Body's content read back as an object.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization

Public Class SoapEnvelope
    Inherits XmlDocument

    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const EncodingNs As String = "http://schemas.xmlsoap.org/soap/encoding/"
    Private Shared ReadOnly m_serializers As New System.Collections.Generic.Dictionary(Of String, XmlSerializer)

    ' A new envelope holds an empty Body.
    Public Sub New()
        MyBase.New()
        LoadXml("<soap:Envelope xmlns:soap=""" & SoapNs & """><soap:Body /></soap:Envelope>")
    End Sub

    ' The soap:Body element of the envelope loaded now.
    Public ReadOnly Property Body() As XmlElement
        Get
            Return DocumentElement.Item("Body", SoapNs)
        End Get
    End Property

    ' Reads the Body's content, from its first child on, as an object of bodyType. Types marked
    ' SoapType are SOAP-encoded: multiRef elements (id/href) anywhere in the Body are resolved.
    ' Other types (XmlType, literal) are read from the first child by a plain XmlSerializer.
    Public Function GetBodyObject(ByVal bodyType As Type, ByVal defaultNamespace As String) As Object
        ' The reader runs over the whole text, so the envelope's namespace declarations
        ' (xsi, xsd, soapenc prefixes) stay in scope.
        Dim reader As XmlReader = XmlReader.Create(New StringReader(OuterXml))
        reader.ReadToFollowing("Body", SoapNs)
        reader.Read()
        reader.MoveToContent()

        Dim itemType As Type = bodyType
        If bodyType.IsArray Then
            itemType = bodyType.GetElementType()
        End If
        If Not itemType.IsDefined(GetType(SoapTypeAttribute), False) Then
            Return New XmlSerializer(bodyType, defaultNamespace).Deserialize(reader)
        End If

        ' One part, with no wrapper element: the part is the Body's first element. Building the
        ' serializer takes far longer than reading, so each is built once.
        Dim serializer As XmlSerializer = Nothing
        SyncLock m_serializers
            If Not m_serializers.TryGetValue(bodyType.FullName & " " & defaultNamespace, serializer) Then
                Dim member As New XmlReflectionMember
                member.MemberName = bodyType.Name
                member.MemberType = bodyType
                Dim mapping As XmlMembersMapping = New SoapReflectionImporter(defaultNamespace).ImportMembersMapping( _
                    bodyType.Name, defaultNamespace, New XmlReflectionMember() {member}, False, False, False)
                serializer = XmlSerializer.FromMappings(New XmlMapping() {mapping})(0)
                m_serializers(bodyType.FullName & " " & defaultNamespace) = serializer
            End If
        End SyncLock
        Dim parts() As Object = CType(serializer.Deserialize(reader, EncodingNs), Object())
        Return parts(0)
    End Function

End Class

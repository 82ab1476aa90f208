' Part of the stand-in of the PBX's XML API. Reads the requests and writes the answers of one of
' the library's own SOAP proxy classes from the attributes of its methods, so the stand-in needs
' no hand-written XML: RPC/encoded for the phone, application, messaging and OXO services,
' document/literal/bare for supervision.
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Web.Services.Protocols
Imports System.Xml
Imports System.Xml.Serialization

Public Class SoapCodec
    Public Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Public Const EncNs As String = "http://schemas.xmlsoap.org/soap/encoding/"

    Private ReadOnly m_proxy As Type
    Private ReadOnly m_byElement As New Dictionary(Of String, MethodInfo)
    Private ReadOnly m_byAction As New Dictionary(Of String, MethodInfo)
    Private ReadOnly m_serializers As New Dictionary(Of String, XmlSerializer)

    Public Sub New(ByVal proxy As Type)
        m_proxy = proxy
        For Each mi As MethodInfo In proxy.GetMethods()
            Dim rpc As SoapRpcMethodAttribute = RpcOf(mi)
            If rpc IsNot Nothing Then
                m_byElement(If(String.IsNullOrEmpty(rpc.RequestElementName), mi.Name, rpc.RequestElementName)) = mi
            ElseIf DocOf(mi) IsNot Nothing Then
                m_byAction(DocOf(mi).Action) = mi
            End If
        Next
    End Sub

    Private Shared Function RpcOf(ByVal mi As MethodInfo) As SoapRpcMethodAttribute
        Return CType(Attribute.GetCustomAttribute(mi, GetType(SoapRpcMethodAttribute)), SoapRpcMethodAttribute)
    End Function

    Private Shared Function DocOf(ByVal mi As MethodInfo) As SoapDocumentMethodAttribute
        Return CType(Attribute.GetCustomAttribute(mi, GetType(SoapDocumentMethodAttribute)), SoapDocumentMethodAttribute)
    End Function

    ' The proxy method a request calls: by SOAPAction for document style, else by the name of
    ' the first Body element (RPC calls may share one SOAPAction). Nothing when unknown.
    Public Function Method(ByVal soapAction As String, ByVal element As String) As MethodInfo
        Dim mi As MethodInfo = Nothing
        If m_byAction.TryGetValue(soapAction.Trim(""""c), mi) Then Return mi
        m_byElement.TryGetValue(element, mi)
        Return mi
    End Function

    Private Function Serializer(ByVal mi As MethodInfo, ByVal response As Boolean) As XmlSerializer
        Dim key As String = mi.Name & response.ToString()
        SyncLock m_serializers
            If Not m_serializers.ContainsKey(key) Then
                Dim mapping As XmlMembersMapping
                Dim rpc As SoapRpcMethodAttribute = RpcOf(mi)
                If rpc IsNot Nothing Then
                    Dim importer As New SoapReflectionImporter()
                    For Each inc As SoapIncludeAttribute In m_proxy.GetCustomAttributes(GetType(SoapIncludeAttribute), True)
                        importer.IncludeType(inc.Type)
                    Next
                    If response Then
                        Dim part As SoapElementAttribute = CType(Attribute.GetCustomAttribute(mi.ReturnParameter, GetType(SoapElementAttribute)), SoapElementAttribute)
                        Dim members As New List(Of XmlReflectionMember)
                        If mi.ReturnType IsNot GetType(Void) Then
                            Dim member As New XmlReflectionMember()
                            member.MemberName = If(part Is Nothing, mi.Name & "Result", part.ElementName)
                            member.MemberType = mi.ReturnType
                            members.Add(member)
                        End If
                        mapping = importer.ImportMembersMapping(If(String.IsNullOrEmpty(rpc.ResponseElementName), mi.Name & "Response", rpc.ResponseElementName), rpc.ResponseNamespace, members.ToArray(), True, True, False)
                    Else
                        Dim members As New List(Of XmlReflectionMember)
                        For Each p As ParameterInfo In mi.GetParameters()
                            Dim member As New XmlReflectionMember()
                            member.MemberName = p.Name
                            member.MemberType = p.ParameterType
                            members.Add(member)
                        Next
                        mapping = importer.ImportMembersMapping(If(String.IsNullOrEmpty(rpc.RequestElementName), mi.Name, rpc.RequestElementName), rpc.RequestNamespace, members.ToArray(), True, True, False)
                    End If
                Else
                    Dim doc As SoapDocumentMethodAttribute = DocOf(mi)
                    Dim importer As New XmlReflectionImporter()
                    For Each inc As XmlIncludeAttribute In m_proxy.GetCustomAttributes(GetType(XmlIncludeAttribute), True)
                        importer.IncludeType(inc.Type)
                    Next
                    Dim member As New XmlReflectionMember()
                    If response Then
                        member.MemberName = mi.Name & "Result"
                        member.MemberType = mi.ReturnType
                        member.XmlAttributes = New XmlAttributes(mi.ReturnParameter)
                        mapping = importer.ImportMembersMapping(mi.Name & "Response", doc.ResponseNamespace, New XmlReflectionMember() {member}, False)
                    Else
                        Dim p As ParameterInfo = mi.GetParameters()(0)
                        member.MemberName = p.Name
                        member.MemberType = p.ParameterType
                        member.XmlAttributes = New XmlAttributes(p)
                        mapping = importer.ImportMembersMapping(mi.Name, doc.RequestNamespace, New XmlReflectionMember() {member}, False)
                    End If
                End If
                m_serializers(key) = XmlSerializer.FromMappings(New XmlMapping() {mapping})(0)
            End If
            Return m_serializers(key)
        End SyncLock
    End Function

    ' The arguments of a request, read from its Body.
    Public Function ReadRequest(ByVal mi As MethodInfo, ByVal body As XmlElement) As Object()
        Dim reader As XmlReader = XmlReader.Create(New StringReader(body.OwnerDocument.OuterXml))
        reader.ReadToFollowing("Body", SoapNs)
        reader.Read()
        reader.MoveToContent()
        If RpcOf(mi) IsNot Nothing Then
            Return CType(Serializer(mi, False).Deserialize(reader, EncNs), Object())
        End If
        Return CType(Serializer(mi, False).Deserialize(reader), Object())
    End Function

    ' The whole answer envelope for a method's return value.
    Public Function WriteResponse(ByVal mi As MethodInfo, ByVal value As Object) As String
        Return Envelope(Sub(w As XmlWriter)
                            If RpcOf(mi) IsNot Nothing Then
                                w.WriteAttributeString("soap", "encodingStyle", SoapNs, EncNs)
                                Serializer(mi, True).Serialize(w, If(mi.ReturnType Is GetType(Void), New Object() {}, New Object() {value}), Nothing, EncNs)
                            Else
                                Serializer(mi, True).Serialize(w, New Object() {value})
                            End If
                        End Sub)
    End Function

    ' A SOAP envelope whose Body the writer fills.
    Public Shared Function Envelope(ByVal body As Action(Of XmlWriter)) As String
        Dim sb As New StringBuilder()
        Dim settings As New XmlWriterSettings()
        settings.OmitXmlDeclaration = True
        Using w As XmlWriter = XmlWriter.Create(sb, settings)
            w.WriteStartElement("soap", "Envelope", SoapNs)
            w.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
            w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            w.WriteAttributeString("xmlns", "soapenc", Nothing, EncNs)
            w.WriteStartElement("soap", "Body", SoapNs)
            body(w)
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        Return "<?xml version=""1.0"" encoding=""utf-8""?>" & sb.ToString()
    End Function

    Public Shared Function Fault(ByVal message As String) As String
        Return Envelope(Sub(w As XmlWriter)
                            w.WriteStartElement("soap", "Fault", SoapNs)
                            w.WriteElementString("faultcode", "soap:Server")
                            w.WriteElementString("faultstring", message)
                            w.WriteEndElement()
                        End Sub)
    End Function

    ' An event of the event channel: the answer of the proxy's event method of that name (as
    ' e_callState), whose wrapper prefix is renamed to one that no other prefix starts with.
    ' A document method's event (e_Supervisions) is its return element in a <name>Response
    ' wrapper of the service's namespace (prefix ns1), with the fields of its literal types under
    ' the prefix t: HandleXml drops ns1 and moves unprefixed fields out of their namespace.
    Public Function EventMessage(ByVal name As String, ByVal value As Object) As String
        If m_byAction.ContainsKey(name) Then Return DocumentEvent(m_byAction(name), value)
        Return WriteResponse(m_byElement(name), value).Replace("xmlns:q1=", "xmlns:ns1=").Replace("q1:", "ns1:")
    End Function

    Private Function DocumentEvent(ByVal mi As MethodInfo, ByVal value As Object) As String
        Dim service As String = CType(Attribute.GetCustomAttribute(m_proxy, GetType(System.Web.Services.WebServiceBindingAttribute)), System.Web.Services.WebServiceBindingAttribute).Namespace
        Dim serializer As XmlSerializer
        SyncLock m_serializers
            If Not m_serializers.ContainsKey(mi.Name) Then
                Dim member As New XmlReflectionMember()
                member.MemberName = mi.Name & "Result"
                member.MemberType = mi.ReturnType
                member.XmlAttributes = New XmlAttributes(mi.ReturnParameter)
                Dim mapping As XmlMembersMapping = New XmlReflectionImporter().ImportMembersMapping(mi.Name & "Response", service, New XmlReflectionMember() {member}, True)
                m_serializers(mi.Name) = XmlSerializer.FromMappings(New XmlMapping() {mapping})(0)
            End If
            serializer = m_serializers(mi.Name)
        End SyncLock
        Dim prefixes As New XmlSerializerNamespaces()
        prefixes.Add("ns1", service)
        prefixes.Add("t", DocOf(mi).ResponseNamespace)
        Return Envelope(Sub(w As XmlWriter) serializer.Serialize(w, New Object() {value}, prefixes))
    End Function

    Public Shared ReadOnly App As New SoapCodec(GetType(ValtaZa.AppService.XmlAppService))
    Public Shared ReadOnly Phone As New SoapCodec(GetType(ValtaZa.PhoneService.XmlPhoneService))
    Public Shared ReadOnly Oxo As New SoapCodec(GetType(ValtaZa.OxoService.XmlOxoService))
    Public Shared ReadOnly Messaging As New SoapCodec(GetType(ValtaZa.MessagingService.XmlMessagingService))
    Public Shared ReadOnly Supervision As New SoapCodec(GetType(ValtaZa.SupervisionService.XmlSupervisionService))
End Class

' Plain stand-in of the PBX's XML API (a device that this machine lacks): an HTTP server on
' 127.0.0.1 that serves XmlApp, XmlPhone, XmlOxo, XmlMessaging and XmlSupervision under
' /services/xmlsrv/services/. Each request is decoded with the library's own proxy metadata and
' handed to the handler method of the same name; the answer is encoded the same way. A
' startSubscribeApp request opens the event channel: its response stays open and carries one SOAP
' envelope per event, each ended by STX.
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Threading
Imports System.Xml

''' <summary>
''' Each request runs on a thread-pool thread, but every handler call holds the lock on the Pbx
''' object, so handlers never run at once; parsing the envelope and encoding the answer happen
''' outside that lock. Any failure, including an unknown service or an exception thrown inside a
''' handler, becomes a SOAP fault with HTTP status 500.
''' </summary>
Public Class PbxServer
    Public Const BasePath As String = "/services/xmlsrv/services/"

    Private ReadOnly m_listener As New HttpListener()
    Private ReadOnly m_services As New Dictionary(Of String, KeyValuePair(Of SoapCodec, Object))
    Public ReadOnly Pbx As Pbx

    Public Sub New(ByVal port As Integer, ByVal dataFile As String)
        Pbx = New Pbx(dataFile)
        Pbx.OpenMailboxes("http://127.0.0.1:" & port, dataFile)
        m_listener.Prefixes.Add("http://127.0.0.1:" & port & BasePath)
        AddService("XmlApp", SoapCodec.App, New AppHandler(Pbx))
        AddService("XmlPhone", SoapCodec.Phone, New PhoneHandler(Pbx))
        AddService("XmlOxo", SoapCodec.Oxo, New OxoHandler(Pbx))
        AddService("XmlMessaging", SoapCodec.Messaging, New MessagingHandler(Pbx))
        AddService("XmlSupervision", SoapCodec.Supervision, New SupervisionHandler(Pbx))
    End Sub

    Private Sub AddService(ByVal name As String, ByVal codec As SoapCodec, ByVal handler As Object)
        m_services(name) = New KeyValuePair(Of SoapCodec, Object)(codec, handler)
    End Sub

    Public Sub Start()
        m_listener.Start()
        Dim loopThread As New Thread(AddressOf Listen)
        loopThread.IsBackground = True
        loopThread.Start()
    End Sub

    Public Sub [Stop]()
        Pbx.DropEventChannels()
        m_listener.Close()
    End Sub

    Private Sub Listen()
        Do While m_listener.IsListening
            Try
                Dim context As HttpListenerContext = m_listener.GetContext()
                ThreadPool.QueueUserWorkItem(Sub(c) Serve(CType(c, HttpListenerContext)), context)
            Catch ex As Exception
                If Not m_listener.IsListening Then Exit Do
            End Try
        Loop
    End Sub

    Private Sub Serve(ByVal context As HttpListenerContext)
        Dim answer As String
        Try
            Dim text As String
            Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
                text = reader.ReadToEnd()
            End Using
            Dim doc As New XmlDocument()
            doc.LoadXml(text)
            Dim names As New XmlNamespaceManager(doc.NameTable)
            names.AddNamespace("soap", SoapCodec.SoapNs)
            Dim body As XmlElement = CType(doc.SelectSingleNode("/soap:Envelope/soap:Body", names), XmlElement)
            Dim operation As XmlElement = Nothing
            For Each node As XmlNode In body.ChildNodes
                If TypeOf node Is XmlElement Then operation = CType(node, XmlElement) : Exit For
            Next
            Dim serviceName As String = context.Request.Url.AbsolutePath.Substring(BasePath.Length)
            If serviceName = "XmlApp" AndAlso operation.LocalName = "startSubscribeApp" Then
                Pbx.OpenEventChannel(context.Response)
                Return
            End If
            Dim service As KeyValuePair(Of SoapCodec, Object) = m_services(serviceName)
            Dim method As MethodInfo = service.Key.Method(If(context.Request.Headers("SOAPAction"), ""), operation.LocalName)
            Dim handler As MethodInfo = If(method Is Nothing, Nothing, service.Value.GetType().GetMethod(method.Name))
            If handler Is Nothing Then
                answer = SoapCodec.Fault("Operation not supported: " & operation.LocalName)
                context.Response.StatusCode = 500
            Else
                Dim result As Object
                SyncLock Pbx
                    result = handler.Invoke(service.Value, service.Key.ReadRequest(method, body))
                End SyncLock
                answer = service.Key.WriteResponse(method, result)
            End If
        Catch ex As Exception
            If TypeOf ex Is TargetInvocationException Then ex = ex.InnerException
            answer = SoapCodec.Fault(ex.Message)
            context.Response.StatusCode = 500
        End Try
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(answer)
        context.Response.ContentType = "text/xml; charset=utf-8"
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub
End Class

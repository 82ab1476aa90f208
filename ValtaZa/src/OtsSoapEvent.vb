' Opens one long-lived HTTP POST that carries a SOAP subscribe request, then reads the response
' body as an open-ended stream of STX-separated SOAP messages and re-raises each one as a typed
' event. Control runs from SendStartSubscribeAppMessage through MakeSoapMessage to a new thread
' running ProcessRequest, then through the asynchronous RespCallback and the repeating
' ReadCallback, and each complete message goes through AnalyseEvent and HandleXml to one of the
' Received methods. The instance fields myRequestState and reqThread hold the current request and
' its thread, which Dispose and PowerModeChanged use to abort it. Connection failures, end of
' stream and power suspend all end in OnSoapEventLinkDown, while a message that fails to parse is
' only logged. DestUrl, and ProxySettings if a proxy is wanted, must be set before the subscribe
' message is sent.
Option Strict Off
Option Explicit On 

Imports AocCommon
Imports System.Text
Imports System.Threading


''' <summary>
''' Hidden from COM. The events below are raised from whichever thread runs the read callback, so
''' handlers must marshal to a UI thread themselves.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class OtsSoapEvent
    Implements IDisposable
    'Event triggered when a new INFO/MAIL_NOTIF OTS xml API is received
    Public Event OnMailNotif(ByVal EvtMailNotif As MessagingService.MailNotifEvent)
    'Event triggered when a new INFO/MAIL_BOX_STATE OTS xml API is received
    Public Event OnMailBoxState(ByVal EvtMailBoxState As MessagingService.MailBoxStateEvent)
    'Event triggered when a new INFO/UNANSW_CALL_NOTIF OTS xml API is received
    Public Event OnUnanswdCallNotif(ByVal EvtUnanswerCallNotif As PhoneService.UnansweredCallEvent)
    'Event triggered when a new INFO/SUPERVISION OTS xml API is received
    Public Event OnSupervisions(ByVal supervisions() As SupervisionService.Supervision)
    'Event triggered when a new INFO/DEVICES OTS xml API is received
    Public Event OnDevices(ByVal devices() As SupervisionService.Device)
    'Event triggered when a new INFO/PERSONAL_ATTENDANT_STATE xml API is received
    Public Event OnPersonalAttendantState(ByVal EvtPersonalAttendantState As PhoneService.PersonalAttendantStateEvent)
    'Event triggered when a new INFO/PHONE_STATIC_STATE_2 OTS xml API is received
    Public Event OnPhoneStaticState2(ByVal EvtStaticState2 As PhoneService.PhoneStaticStateEvent2)
    'Event triggered when a new INFO/NOMADE_STATE OTS xml API is received
    Public Event OnNomadeState(ByVal EvtNomadeState As PhoneService.NomadeStateEvent)
    'Event triggered when a new response to START_SUBSRCIBE_APPLICATION OTS xml API is received
    Public Event OnStartSubscribeAppResponse(ByVal label As String, ByVal code As Integer, ByVal subscribeId As Long)
    'Event triggered when a new INFO/CALL_CHANGED OTS xml API is received
    Public Event OnCallChangedState(ByVal EvtcallChangeState As PhoneService.callChangedEvent)
    'Event triggered when new SOAP Event link is down
    Public Event OnSoapEventLinkDown()
    'Event triggered when a new INFO/PHONE_STATIC_STATE OTS xml API is received
    Public Event OnPhoneStaticState(ByVal EvtStaticState As PhoneService.PhoneStaticStateEvent)
    'Events triggered when a new INFO/CALL_STATE OTS xml API
    Public Event OnCallState(ByVal EvtcallState As PhoneService.CallEvent)

    'Dispose the Event SOAP object 
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        ' Do not make this method overridable.
        ' A derived class should not be able to override this method.
        Try
            ' SystemEvents is static and keeps a reference to this instance through the handler,
            ' so the handler must be removed for the object to be collected.
            RemoveHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf PowerModeChanged
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Removing power mode event handler")
            'Manages the destruction of the class in order to avoid memory leak
            Try
                ' If no message was ever sent, myRequestState is Nothing and this access throws,
                ' which the inner Catch only logs before Dispose(True) still runs.
                If Not myRequestState.request Is Nothing Then
                    ' Aborting makes any pending EndGetResponse or EndRead throw, so the callbacks
                    ' also raise OnSoapEventLinkDown during disposal.
                    myRequestState.request.Abort() 'Abort any existing request
                End If
            Catch ex As Exception
                MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Exception occured whilst aborting web request in OtsSoapEvent.Dispose()")
            End Try
            Dispose(True)
            GC.SuppressFinalize(Me)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Aborting reqThread only matters while ProcessRequest is still posting, because that thread
    ''' returns as soon as BeginGetResponse is issued.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not reqThread Is Nothing Then
                reqThread.Abort()
            End If
        End If
    End Sub

    'OTS Server Url (ie http://localhost)
    Private m_strUrl As String
    'Proxy Address
    Private m_proxySettings As Configuration.ProxySettings
    Private m_proxy As System.Net.WebProxy

    ''' <summary>
    ''' Pairs a SOAP body string with the instance it belongs to.
    ''' </summary>
    Structure SoapEventData

        Public soapBody As String
        Public instance As OtsSoapEvent
    End Structure

    ''' <summary>
    ''' Per-request state passed as AsyncState through RespCallback and ReadCallback, which are
    ''' Shared and reach the owning instance only through initiator.
    ''' </summary>
    Public Class RequestState
        Private BUFFER_SIZE As Integer = 1024
        ''' <summary>
        ''' Holds only the text after the last STX seen, meaning a message whose end has not yet
        ''' arrived.
        ''' </summary>
        Public requestData As StringBuilder
        Public soapEnv As String
        Public soapAction As String
        Public BufferRead() As Byte
        Public request As System.Net.HttpWebRequest
        Public response As System.Net.HttpWebResponse
        Public streamResponse As System.IO.Stream
        Public initiator As OtsSoapEvent
        ''' <summary>
        ''' A stateful UTF-8 decoder, so a multi-byte character split across two reads is decoded
        ''' whole on the second read instead of becoming garbage.
        ''' </summary>
        Public decoder As Decoder = Encoding.UTF8.GetDecoder()

        Public Sub New()
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "RequestState object creation")
            ' ReDim takes an upper bound, so BufferRead holds 1025 bytes, and each BeginRead asks
            ' for up to that many.
            ReDim BufferRead(BUFFER_SIZE)
            requestData = New StringBuilder("")
        End Sub
    End Class
    ''' <summary>
    ''' Replaced by every MakeSoapMessage call, so Dispose and a power suspend abort only the most
    ''' recent request.
    ''' </summary>
    Dim myRequestState As RequestState
    Dim reqThread As Thread

    'Get the Destination Url.: OTS Server Url
    Public Property DestUrl() As String
        Get
            ' ProcessRequest reads this value through myRequestState.initiator, so it must be set
            ' before a message is sent.
            DestUrl = m_strUrl
        End Get
        Set(ByVal Value As String)
            m_strUrl = Value
        End Set
    End Property

    'Get the ProxyAddress.
    Public Property ProxySettings() As Configuration.ProxySettings
        Get
            ' When left Nothing, ProcessRequest sets the request's Proxy to Nothing and connects
            ' directly with no proxy.
            ProxySettings = m_proxySettings
        End Get
        Set(ByVal Value As Configuration.ProxySettings)
            m_proxySettings = Value
        End Set
    End Property

    'Send an Event to notify of START_SUBRCIBE_APPLICATION response event
    Public Sub StartSubscribeAppResponseReceived(ByVal label As String, ByVal code As Integer, ByVal subscribeId As Long)
        ' Each of these methods raises its event synchronously on the calling thread. When
        ' HandleXml is the caller, an exception thrown by a handler is caught and logged there, so
        ' the event stream keeps reading.
        RaiseEvent OnStartSubscribeAppResponse(label, code, subscribeId)
    End Sub

    'Send an Event to notify of INFO/callChanged event
    Public Sub CallChangedStateEventReceived(ByVal EvtcallChangedState As PhoneService.callChangedEvent)
        RaiseEvent OnCallChangedState(EvtcallChangedState)
    End Sub

    'Send an Event to notify of INFO/CALL_STATE event
    Public Sub CallStateEventReceived(ByVal EvtcallState As PhoneService.CallEvent)
        RaiseEvent OnCallState(EvtcallState)
    End Sub

    'Send an Event to notify of INFO/PHONE_STATIC_STATE event
    Public Sub PhoneStaticStateReceived(ByVal EvtStaticState As PhoneService.PhoneStaticStateEvent)
        RaiseEvent OnPhoneStaticState(EvtStaticState)
    End Sub

    'Send an Event to notify of INFO/NOMADE_STATE event
    Public Sub NomadeStateReceived(ByVal EvtNomadeState As PhoneService.NomadeStateEvent)
        RaiseEvent OnNomadeState(EvtNomadeState)
    End Sub

    'Send an Event to notify of INFO/PERSONAL_ATTENDANT_STATE event
    Public Sub PersonalAttendantStateReceived(ByVal EvtPersonalAttendantState As PhoneService.PersonalAttendantStateEvent)
        RaiseEvent OnPersonalAttendantState(EvtPersonalAttendantState)
    End Sub

    'Send an Event to notify of INFO/UNANSW_CALL_NOTIF event
    Public Sub UnanswdCallNotifReceived(ByVal EvtUnanswerCallNotif As PhoneService.UnansweredCallEvent)
        RaiseEvent OnUnanswdCallNotif(EvtUnanswerCallNotif)
    End Sub

    'Send an Event to notify of INFO/MAIL_NOTIF event
    Public Sub MailNotifReceived(ByVal EvtMailNotif As MessagingService.MailNotifEvent)
        RaiseEvent OnMailNotif(EvtMailNotif)
    End Sub

    'Send an Event to notify of INFO/MAIL_BOX_STATE event
    Public Sub MailBoxStateReceived(ByVal EvtMailBoxState As MessagingService.MailBoxStateEvent)
        RaiseEvent OnMailBoxState(EvtMailBoxState)
    End Sub

    'Send an Event to notify of INFO/SUPERVISIONS event
    Public Sub SupervisionsReceived(ByVal EvtSupervisions() As SupervisionService.Supervision)
        RaiseEvent OnSupervisions(EvtSupervisions)
    End Sub

    'Send an Event to notify of INFO/DEVICES event
    Public Sub DevicesReceived(ByVal EvtDevices() As SupervisionService.Device)
        RaiseEvent OnDevices(EvtDevices)
    End Sub

    'Send an Event to notify of INFO/PHONE_STATIC_STATE_2 event
    Public Sub PhoneStaticState2Received(ByVal EvtStaticState2 As PhoneService.PhoneStaticStateEvent2)
        RaiseEvent OnPhoneStaticState2(EvtStaticState2)
    End Sub

    'Send an Event to notify of SOAP event link down
    Public Sub SoapEventLinkDown()
        ' Raised by a failed post, a failed response, end of stream, any read error and a power
        ' suspend, so subscribers can get it more than once for one broken link.
        RaiseEvent OnSoapEventLinkDown()
    End Sub

    ' Make SOAP message for START_SUBRCIBE_APPLICATION XML API 
    Public Sub SendStartSubscribeAppMessage(ByVal szApplicationId As String)
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Begin Sub OTSSoapEvent::SendStartSubscribeAppMessage")
        Dim rootNode As Xml.XmlElement
        Dim paramNode As Xml.XmlElement
        Dim contentNode As Xml.XmlElement
        Dim requestEnv As Microsoft.Web.Services2.SoapEnvelope

        ' Builds a body holding a startSubscribeApp element with one applicationId child. The
        ' child is created in the XML Schema instance namespace, not the application namespace.
        requestEnv = New Microsoft.Web.Services2.SoapEnvelope()
        rootNode = requestEnv.Body
        contentNode = requestEnv.CreateElement("tns", "startSubscribeApp", "http://xmlapi.lormevan.com/app")
        paramNode = requestEnv.CreateElement("applicationId", "http://www.w3.org/2001/XMLSchema-instance")
        contentNode.AppendChild(paramNode)
        rootNode.AppendChild(contentNode)

        'Fill in ID Application tag
        paramNode.InnerText = szApplicationId
        ' Returns as soon as the posting thread starts. The server's answer arrives later on the
        ' stream and surfaces as OnStartSubscribeAppResponse, and the SOAPAction header is sent as
        ' an empty string.
        MakeSoapMessage(requestEnv.InnerXml, "")
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "End Sub OTSSoapEvent::SendStartSubscribeAppMessage")
    End Sub

    ''' <summary>
    ''' Has the WaitOrTimerCallback signature. It aborts only when timedOut is True, and CType
    ''' throws if state is anything but an HttpWebRequest.
    ''' </summary>
    Private Shared Sub TimeoutCallback(ByVal state As Object, ByVal timedOut As Boolean)
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Begin Sub OTSSoapEvent::TimeoutCallback")
        If timedOut Then
            Dim request As Net.HttpWebRequest
            request = CType(state, Net.HttpWebRequest)
            If Not request Is Nothing Then
                request.Abort()
            End If
        End If
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "End Sub OTSSoapEvent::TimeoutCallback")
    End Sub

    'Make Http SOAP events request in Asynchronous way.
    Private Sub ProcessRequest()
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Begin Sub OTSSoapEvent::ProcessRequest")

        Dim request As System.Net.HttpWebRequest
        Dim bufBody() As Byte
        Dim requestStream As System.IO.Stream
        Try
            'Prepare a request for OTS soap event in asynchronous mode
            System.Net.ServicePointManager.CertificatePolicy = New Configuration.CertificateValidation
            ' Sends the body right away instead of waiting for a 100-Continue reply, and with
            ' Nagle off small writes go out without being held back.
            System.Net.ServicePointManager.Expect100Continue = False
            System.Net.ServicePointManager.UseNagleAlgorithm = False

            ' Option Strict Off lets the WebRequest be assigned to an HttpWebRequest variable. A
            ' URL with a non-HTTP scheme makes that conversion throw, which lands in the Catch and
            ' reports the link down.
            request = Net.WebRequest.Create(myRequestState.initiator.m_strUrl)
            If Not m_proxySettings Is Nothing Then
                request.Proxy = m_proxySettings.Proxy
            Else
                request.Proxy = Nothing
            End If
            ' Gives the stream its own connection group so it does not share a pooled connection
            ' with other requests. The name only has one-second resolution, so two requests
            ' created in the same second share a group.
            request.ConnectionGroupName() = "SoapEvent " + DateTime.Now.ToString()
            ' 120000 ms is two minutes.
            request.ReadWriteTimeout = 120000
            request.Method = "POST"
            request.KeepAlive = True

            request.Headers.Add("SOAPAction", myRequestState.soapAction)
            request.ContentType = "text/xml; charset=utf-8"

            ' ContentLength must count bytes, not characters. For example, an application id
            ' containing "é" adds two bytes but only one character.
            bufBody = Encoding.UTF8.GetBytes(myRequestState.soapEnv)
            request.ContentLength = bufBody.Length

            requestStream = request.GetRequestStream()
            requestStream.Write(bufBody, 0, bufBody.Length)
            requestStream.Close()

            ' Stored before BeginGetResponse so Dispose and PowerModeChanged can abort the request
            ' from now on.
            myRequestState.request = request
            ' This thread ends here. The response is handled on a thread-pool thread in
            ' RespCallback, with myRequestState as the AsyncState.
            myRequestState.request.BeginGetResponse(New AsyncCallback(AddressOf OtsSoapEvent.RespCallback), myRequestState)

        Catch excep As Exception
            ' request is still Nothing if WebRequest.Create itself threw.
            If Not request Is Nothing Then
                request.Abort()
            End If
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_ERROR, Category.WmcError, "OTSSoapEvent::ProcessRequest exception occur: " & excep.ToString())
            SoapEventLinkDown()
        End Try
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "End Sub OTSSoapEvent::ProcessRequest")
    End Sub
    ''' <summary>
    ''' Ends BeginGetResponse and starts reading the event stream of the response.
    ''' </summary>
    Private Shared Sub RespCallback(ByVal ar As IAsyncResult)
        Dim state As RequestState = CType(ar.AsyncState, RequestState)
        Try
            ' Throws if the request was aborted or the server answered with an HTTP error, and
            ' either case is reported as link down.
            state.response = CType(state.request.EndGetResponse(ar), System.Net.HttpWebResponse)
            state.streamResponse = state.response.GetResponseStream()
            ' Starts the read loop. Each ReadCallback issues the next BeginRead itself, so only
            ' one read is ever outstanding.
            state.streamResponse.BeginRead(state.BufferRead, 0, state.BufferRead.Length, New AsyncCallback(AddressOf OtsSoapEvent.ReadCallback), state)
        Catch ex As Exception
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_ERROR, Category.WmcError, "OTSSoapEvent::RespCallback exception occur: " & ex.ToString())
            state.initiator.SoapEventLinkDown()
        End Try
    End Sub

    ''' <summary>
    ''' Each message of the stream ends with STX and goes to AnalyseEvent. The end of the stream
    ''' or an error flags the link down.
    ''' </summary>
    Private Shared Sub ReadCallback(ByVal ar As IAsyncResult)
        Dim state As RequestState = CType(ar.AsyncState, RequestState)
        Try
            Dim read As Integer = state.streamResponse.EndRead(ar)
            If read > 0 Then
                ' GetCharCount can be zero when a read ends partway through a multi-byte
                ' character. The array is then empty, and the bytes stay inside the decoder until
                ' the next read.
                Dim chars(state.decoder.GetCharCount(state.BufferRead, 0, read) - 1) As Char
                state.decoder.GetChars(state.BufferRead, 0, read, chars, 0)
                state.requestData.Append(chars)
                Dim text As String = state.requestData.ToString()
                ' Example: the buffer holds "<a/>" STX "<b". "<a/>" goes to AnalyseEvent and "<b"
                ' is kept. If the next read brings "/>" STX, the text "<b/>" is dispatched and
                ' nothing is left over.
                Dim pos As Integer = text.IndexOf(ChrW(2))
                Do While pos >= 0
                    state.initiator.AnalyseEvent(text.Substring(0, pos))
                    text = text.Substring(pos + 1)
                    pos = text.IndexOf(ChrW(2))
                Loop
                ' Keeps only the unfinished tail, so text that was already dispatched is never
                ' parsed twice.
                state.requestData = New StringBuilder(text)
                state.streamResponse.BeginRead(state.BufferRead, 0, state.BufferRead.Length, New AsyncCallback(AddressOf OtsSoapEvent.ReadCallback), state)
            Else
                ' A read of zero bytes means the server closed the stream.
                MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "OTSSoapEvent::ReadCallback end of event stream")
                state.response.Close()
                state.initiator.SoapEventLinkDown()
            End If
        Catch ex As Exception
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_ERROR, Category.WmcError, "OTSSoapEvent::ReadCallback exception occur: " & ex.ToString())
            ' The loop is not restarted after an error, so the link stays down until a new
            ' subscribe message is sent.
            state.initiator.SoapEventLinkDown()
        End Try
    End Sub

    'Make Http SOAP events request in Asynchronous way.
    Private Function MakeSoapMessage(ByVal sSoapEnv As String, ByVal sSoapAction As String) As String
        ' The return value is always String.Empty. The real result comes back asynchronously
        ' through the events.
        MakeSoapMessage = String.Empty
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Begin Sub OTSSoapEvent::MakeSoapMessage")

        ' A fresh RequestState gives each request its own buffer, decoder and partial-message
        ' text.
        myRequestState = New RequestState()
        myRequestState.initiator = Me
        myRequestState.soapEnv = sSoapEnv
        myRequestState.soapAction = sSoapAction

        ' Posting runs on a separate foreground thread so the caller does not block on connecting
        ' and writing the body.
        reqThread = New Thread(AddressOf ProcessRequest)
        reqThread.Start()

        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "End Sub OTSSoapEvent::MakeSoapMessage")
    End Function
    'Interprets OTS SOAP Event messages body and callbacks the application if needed
    Private Sub HandleXml(ByVal strXml As String)
        ' Errors are caught and logged in both the inner and outer Try, and a bad message never
        ' raises OnSoapEventLinkDown, so one unparseable message does not stop the stream.
        Try
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Begin Sub OTSSoapEvent::HandleXml")
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Input Argument strXml: " & strXml)
            Dim mySoap As Microsoft.Web.Services2.SoapEnvelope
            Dim szFirstChildTagName As String
            Dim ind As Integer
            Try
                mySoap = New Microsoft.Web.Services2.SoapEnvelope()
                Const STRING_TERMINATION As Char = ChrW(2) '[STX]
                Dim sPos As Integer = strXml.IndexOf(STRING_TERMINATION)
                If (sPos >= 0) Then
                    MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Special Char STX Found")
                    ' ReadCallback already removes the separators it splits on, so this only
                    ' matters for text that reaches HandleXml by another route.
                    strXml = strXml.Replace(STRING_TERMINATION, "")
                End If
                mySoap.LoadXml(strXml)
                ' Dispatch is chosen by the body's first element. An empty Body makes FirstChild
                ' Nothing, and the exception is logged.
                szFirstChildTagName = mySoap.Body.FirstChild.Name
                ind = szFirstChildTagName.IndexOf(":"c)
                If (ind <> -1) Then
                    ' Example: for "ns1:e_callStateResponse", the prefix is "ns1" and the tag
                    ' becomes "e_callStateResponse". The two textual replacements then turn
                    ' "xmlns:ns1" into a default "xmlns" and strip every "ns1:" anywhere in the
                    ' envelope, text content included.
                    Dim namespacePrefix As String = szFirstChildTagName.Substring(0, ind)
                    'remove namespace prefix from tag name
                    szFirstChildTagName = szFirstChildTagName.Remove(0, ind + 1)
                    'remove namespace prefix from soap message
                    strXml = mySoap.InnerXml.Replace("xmlns:" & namespacePrefix, "xmlns")
                    mySoap.InnerXml = strXml.Replace(namespacePrefix & ":", "")
                End If

                MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "OTSSoapEvent::HandleXml Soap Message deserialization")
                'Remove Envelope for use SoapMessage.GetBodyObject when only Body contain the message.
                Dim wrapperNode As Xml.XmlNode
                ' GetBodyObject deserializes the first element in Body, so the response wrapper is
                ' removed and its children are appended to Body in its place.
                wrapperNode = mySoap.Body.FirstChild
                mySoap.Body.RemoveChild(wrapperNode)

                For Each sNode As Xml.XmlNode In wrapperNode.ChildNodes
                    ' Add Child Node to Body
                    mySoap.Body.AppendChild(sNode)
                Next
                MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, (szFirstChildTagName))
                'Interpretes each OTS soap message
                Select Case szFirstChildTagName
                    Case "startSubscribeAppResponse"
                        ' Every occurrence of "result" is replaced, including inside longer names
                        ' and text values.
                        mySoap.InnerXml = mySoap.InnerXml.Replace("result", "StartSubscribeResult")
                        Dim EvtStartAppliResp As AppService.StartSubscribeResult = CType( _
                        mySoap.GetBodyObject(GetType(AppService.StartSubscribeResult), _
                            "http://xmlapi.lormevan.com/app"), AppService.StartSubscribeResult)
                        StartSubscribeAppResponseReceived(EvtStartAppliResp.status.label, EvtStartAppliResp.status.code, _
                                                          EvtStartAppliResp.subscribeId)
                    Case "e_callChangeResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_callChange", "callChangedEvent")
                        Dim EvtcallChangedState As PhoneService.callChangedEvent = CType( _
                            mySoap.GetBodyObject(GetType(PhoneService.callChangedEvent), _
                        "http://xmlapi.lormevan.com/phone"), PhoneService.callChangedEvent)
                        CallChangedStateEventReceived(EvtcallChangedState)
                    Case "e_callStateResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_callState", "CallEvent")
                        ' The replacement ends in ">", so it renames both "<item>" and "</item>"
                        ' array entries to "Call" elements. Items with attributes, such as "<item
                        ' a=...>", keep their name.
                        mySoap.InnerXml = mySoap.InnerXml.Replace("item>", "Call>")
                        Dim EvtcallState As PhoneService.CallEvent = CType( _
                            mySoap.GetBodyObject(GetType(PhoneService.CallEvent), _
                        "http://xmlapi.lormevan.com/phone"), PhoneService.CallEvent)
                        CallStateEventReceived(EvtcallState)
                    Case "e_phoneStaticStateResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_phoneStaticState", "PhoneStaticStateEvent")
                        Dim EvtStaticState As PhoneService.PhoneStaticStateEvent = CType( _
                            mySoap.GetBodyObject(GetType(PhoneService.PhoneStaticStateEvent), _
                            "http://xmlapi.lormevan.com/phone"), PhoneService.PhoneStaticStateEvent)
                        PhoneStaticStateReceived(EvtStaticState)
                    Case "e_nomadeStateResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_nomadeState", "NomadeStateEvent")
                        Dim EvtNomadeState As PhoneService.NomadeStateEvent = CType( _
                            mySoap.GetBodyObject(GetType(PhoneService.NomadeStateEvent), _
                        "http://xmlapi.lormevan.com/phone"), PhoneService.NomadeStateEvent)
                        NomadeStateReceived(EvtNomadeState)
                    Case "e_personalAttendantStateResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_personalAttendantState", "PersonalAttendantStateEvent")
                        Dim EvtPersonalAttendantState As PhoneService.PersonalAttendantStateEvent = CType( _
                            mySoap.GetBodyObject(GetType(PhoneService.PersonalAttendantStateEvent), _
                        "http://xmlapi.lormevan.com/phone"), PhoneService.PersonalAttendantStateEvent)
                        PersonalAttendantStateReceived(EvtPersonalAttendantState)
                    Case "e_unanswdCallNotifResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_unanswdCallNotif", "UnansweredCallEvent")
                        Dim EvtUnanswerCallNotif As PhoneService.UnansweredCallEvent = CType( _
                            mySoap.GetBodyObject(GetType(PhoneService.UnansweredCallEvent), _
                        "http://xmlapi.lormevan.com/phone"), PhoneService.UnansweredCallEvent)
                        UnanswdCallNotifReceived(EvtUnanswerCallNotif)
                    Case "e_MailNotifResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_MailNotif", "MailNotifEvent")
                        Dim EvtMailNotif As MessagingService.MailNotifEvent = CType( _
                            mySoap.GetBodyObject(GetType(MessagingService.MailNotifEvent), _
                        "http://xmlapi.lormevan.com/messaging"), MessagingService.MailNotifEvent)
                        MailNotifReceived(EvtMailNotif)
                    Case "e_MailBoxStateResponse"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_MailBoxState", "MailBoxStateEvent")
                        Dim EvtMailBoxState As MessagingService.MailBoxStateEvent = CType( _
                            mySoap.GetBodyObject(GetType(MessagingService.MailBoxStateEvent), _
                        "http://xmlapi.lormevan.com/messaging"), MessagingService.MailBoxStateEvent)
                        MailBoxStateReceived(EvtMailBoxState)
                    Case "e_SupervisionsResponse"
                        Dim sMessage As String
                        sMessage = mySoap.InnerXml
                        sMessage = sMessage.Replace("e_Supervisions", "ArrayOfSupervision")
                        ' Once e_Supervisions has already become ArrayOfSupervision, this turns
                        ' any remaining plural "Supervisions" names into the singular that the
                        ' element type expects.
                        sMessage = sMessage.Replace("Supervisions", "Supervision")
                        Dim structInfo As Type = GetType(SupervisionService.Supervision)
                        ' Every public field whose type is not primitive gets an empty default
                        ' namespace on its elements. String is not primitive, so string fields are
                        ' included too. The match is a prefix "<name", so it also catches longer
                        ' tag names that begin with a field's name.
                        For Each field As System.Reflection.FieldInfo In structInfo.GetFields()
                            If Not field.FieldType.IsPrimitive Then
                                sMessage = sMessage.Replace("<" & field.Name, "<" & field.Name & " xmlns=""""")
                            End If
                        Next
                        mySoap.InnerXml = sMessage
                        For Each sNode As Xml.XmlNode In mySoap.GetElementsByTagName("staticState")
                            If Not sNode Is Nothing Then
                                ' Removes the xsi:type attribute so the serializer uses the
                                ' declared field type for staticState instead of the type named in
                                ' the message.
                                sNode.Attributes.RemoveNamedItem("xsi:type")
                            End If
                        Next
                        Dim EvtSupervisions() As SupervisionService.Supervision = CType( _
                            mySoap.GetBodyObject(GetType(SupervisionService.Supervision()), _
                        "http://xmlapi.lormevan.com/supervision"), SupervisionService.Supervision())
                        SupervisionsReceived(EvtSupervisions)
                    Case "e_DevicesResponse"
                        Dim sMessage As String
                        sMessage = mySoap.InnerXml
                        sMessage = sMessage.Replace("e_Devices", "ArrayOfDevice")
                        Dim structInfo As Type = GetType(SupervisionService.Device)
                        For Each field As System.Reflection.FieldInfo In structInfo.GetFields()
                            If Not field.FieldType.IsPrimitive Then
                                ' Unlike the Supervisions case, this match requires ">" right
                                ' after the name, so only tags without attributes get the empty
                                ' namespace.
                                sMessage = sMessage.Replace("<" & field.Name & ">", "<" & field.Name & " xmlns="""">")
                            End If
                        Next
                        mySoap.InnerXml = sMessage
                        Dim EvtDevices() As SupervisionService.Device = CType( _
                            mySoap.GetBodyObject(GetType(SupervisionService.Device()), _
                        "http://xmlapi.lormevan.com/supervision"), SupervisionService.Device())
                        DevicesReceived(EvtDevices)
                    Case "e_phoneStaticState2Response"
                        mySoap.InnerXml = mySoap.InnerXml.Replace("e_phoneStaticState2", "PhoneStaticStateEvent2")
                        Dim EvtStaticState2 As PhoneService.PhoneStaticStateEvent2 = CType( _
                            mySoap.GetBodyObject(GetType(PhoneService.PhoneStaticStateEvent2), _
                            "http://xmlapi.lormevan.com/phone"), PhoneService.PhoneStaticStateEvent2)
                        PhoneStaticState2Received(EvtStaticState2)
                    ' Raises no event. Because it still arrives as a message, it keeps data
                    ' flowing on the stream.
                    Case "e_ping"
                        ' Nothing to do here.
                End Select
            Catch ex As Exception
                MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_ERROR, Category.WmcError, "OTSSoapEvent::HandleXml exception occur: " & ex.ToString())
            End Try
        Catch ex As Exception
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_ERROR, Category.WmcError, "OTSSoapEvent::HandleXml exception occur: " & ex.ToString())
        End Try
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "End Sub OTSSoapEvent::HandleXml")
    End Sub


    'Extracts the SOAP xml from an Http response and interprets it
    Private Sub AnalyseEvent(ByVal strHttpResponse As String)
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Begin Sub OTSSoapEvent::AnalyseEvent")
        Dim nPos As Integer
        ' Drops anything before the first "<", such as line breaks or other leading text. A
        ' segment with no "<", for example the empty text between two adjacent STX characters, is
        ' ignored.
        nPos = strHttpResponse.IndexOf("<", 0, strHttpResponse.Length)
        If nPos <> -1 Then
            HandleXml(strHttpResponse.Substring(nPos, strHttpResponse.Length - nPos))
        End If
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "End Sub OTSSoapEvent::AnalyseEvent")
    End Sub


    Public Sub New()
        MyBase.New()
        ' Subscribes to system power changes so a suspend can tear the stream down. Dispose
        ' removes this handler.
        AddHandler Microsoft.Win32.SystemEvents.PowerModeChanged, AddressOf Me.PowerModeChanged ' Add a handler
        MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Adding power mode event handler")

    End Sub

    Public Sub PowerModeChanged(ByVal sender As Object, ByVal e As Microsoft.Win32.PowerModeChangedEventArgs)
        ' Resume only writes a log entry. Reconnecting after resume is left to whoever handles
        ' OnSoapEventLinkDown.
        If e.Mode = Microsoft.Win32.PowerModes.Resume Then
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Resuming power at " + DateTime.Now.ToString)
        ElseIf e.Mode = Microsoft.Win32.PowerModes.Suspend Then
            ' Subscribers are told the link is down before the request is aborted. The abort then
            ' makes the pending callback fail, which reports link down a second time.
            SoapEventLinkDown()
            If Not myRequestState Is Nothing AndAlso Not myRequestState.request Is Nothing Then
                myRequestState.request.Abort() 'Abort any existing request
            End If
            ' Holds the SystemEvents notification thread for five seconds before suspend
            ' continues, giving the abort and the link-down handlers time to run.
            System.Threading.Thread.Sleep(5 * 1000)
            MyGLog.Add(AocCommon.Assembly.valtaZa, Severity.Sev_INFO, Category.WmcInfo, "Suspending power" + DateTime.Now.ToString)
        End If
    End Sub

End Class

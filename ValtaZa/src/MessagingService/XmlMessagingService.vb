' Wraps a remote SOAP messaging service as a typed .NET client, so callers work with method calls
' and result objects instead of raw XML. Each remote operation appears as a triple: a blocking
' method, a Begin method that starts the same request in the background, and an End method that
' collects its result. All of them hand a positional argument array to the base
' SoapHttpClientProtocol, which builds the RPC-style SOAP envelope, posts it to Url and turns the
' reply back into objects. The only state is what the base class holds: the endpoint, credentials,
' timeout and similar request settings, shared by every call made through one instance.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MessagingService

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these wrappers, and
    ''' DesignerCategory("code") keeps the designer from opening the class as a visual component.
    ''' The binding attribute gives the SOAP binding name and namespace that every operation below
    ''' repeats. The four SoapInclude entries let the SOAP serializer recognise those types when
    ''' they appear in requests or responses, including where a declared type is a base or Object; a
    ''' new type that can arrive this way needs its own entry here, or serialization of it fails at
    ''' run time.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.ComponentModel.DesignerCategoryAttribute("code"),
     System.Web.Services.WebServiceBindingAttribute(Name:="XmlMessagingServiceSoap", [Namespace]:="http://xmlapi.lormevan.com/messaging"),
     System.Xml.Serialization.SoapIncludeAttribute(GetType(IMMsgHeader)),
     System.Xml.Serialization.SoapIncludeAttribute(GetType(IMForwardNoHeaderResultItem)),
     System.Xml.Serialization.SoapIncludeAttribute(GetType(IMSendResultItem)),
     System.Xml.Serialization.SoapIncludeAttribute(GetType(IMDestination))>
    Public Class XmlMessagingService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Creates a client that targets a fixed default endpoint; deployments that reach the
        ''' service elsewhere must assign Url after construction and before the first call, because
        ''' every request reads it at send time.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Url is inherited from the base class; it is set once here and never changed by the
            ' shown code, so a single instance always talks to whichever endpoint was assigned
            ' last.
            Me.Url = "http://localhost:8080/services/XmlMessaging"
        End Sub

        ''' <summary>
        ''' RPC style means parameters and the return value travel as SOAP-encoded elements named
        ''' after the .NET parameters, so renaming pVoiceMailPassword or pPhoneNumber changes the
        ''' XML sent and the server may no longer recognise the request. SoapElementAttribute on the
        ''' return type names the reply element loginReturn, which the deserializer must find.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("login", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function login(ByVal pVoiceMailPassword As String, ByVal pPhoneNumber As String) As <System.Xml.Serialization.SoapElementAttribute("loginReturn")> AlcSessionResult
            ' The literal "login" must match this method's own name, because the base class looks
            ' up the parameter and return mappings by that name; the array order must match the
            ' parameter list, since values are written in position order.
            Dim results() As Object = Me.Invoke("login", New Object() {pVoiceMailPassword, pPhoneNumber})
            ' Element 0 of the reply array holds the return value; CType throws
            ' InvalidCastException if the deserialized object is of another type, while an empty
            ' reply element comes through as Nothing and passes unchanged to the caller.
            Return CType(results(0), AlcSessionResult)
        End Function

        ''' <summary>
        ''' Starts the same login request without blocking and returns at once; callback runs when
        ''' the reply arrives, and asyncState is handed back unchanged through the IAsyncResult so
        ''' the caller can match replies to requests.
        ''' </summary>
        Public Function Beginlogin(ByVal pVoiceMailPassword As String, ByVal pPhoneNumber As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("login", New Object() {pVoiceMailPassword, pPhoneNumber}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Must receive the IAsyncResult returned by Beginlogin on this instance; it blocks until
        ''' the reply is in if the call has not finished.
        ''' </summary>
        Public Function Endlogin(ByVal asyncResult As System.IAsyncResult) As AlcSessionResult
            ' Any SOAP fault or transport error from the background request is rethrown here
            ' rather than in Beginlogin, so error handling for asynchronous calls belongs around
            ' the End call.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcSessionResult)
        End Function

        ''' <summary>
        ''' Declared as a Sub, so the reply carries no value the caller sees; a fault from the
        ''' server still surfaces as an exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("logout", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Sub logout(ByVal pSvcSessionId As String)
            ' The result array from Invoke is discarded; only the exception path tells the caller
            ' the request failed.
            Me.Invoke("logout", New Object() {pSvcSessionId})
        End Sub

        Public Function Beginlogout(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("logout", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Calling EndInvoke is what completes the background request and surfaces its errors, so
        ''' it is needed even though nothing is returned.
        ''' </summary>
        Public Sub Endlogout(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Takes only the session string; like most operations here, it does not check that string
        ''' locally, so an empty or stale value reaches the server as is and any rejection comes
        ''' back as a fault or inside the IMResult.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("hangup", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function hangup(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("hangupReturn")> IMResult
            Dim results() As Object = Me.Invoke("hangup", New Object() {pSvcSessionId})
            Return CType(results(0), IMResult)
        End Function

        Public Function Beginhangup(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("hangup", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endhangup(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' Unlike the session-string operations, this one sends a single structured SubscribeInvoke
        ''' object, serialized field by field, and names its reply element status rather than
        ''' following the nameReturn pattern.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("subscribe", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function subscribe(ByVal invoke As SubscribeInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' Me is required here because the parameter named invoke would otherwise shadow the
            ' inherited Invoke method inside this body.
            Dim results() As Object = Me.Invoke("subscribe", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' The same shadowing applies in the Begin method, where Me.BeginInvoke keeps the call
        ''' bound to the base class.
        ''' </summary>
        Public Function Beginsubscribe(ByVal invoke As SubscribeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("subscribe", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function Endsubscribe(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' Takes the session string, not a SubscribeInvoke, and reads the same status element as
        ''' subscribe, so both return AlcStatus for the caller to inspect.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("unsubscribe", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function unsubscribe(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("unsubscribe", New Object() {pSvcSessionId})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function Beginunsubscribe(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("unsubscribe", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endunsubscribe(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' Returns an IMCapabilities object; its content comes entirely from the server reply, and
        ''' the client does not cache it, so each call makes a fresh round trip.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCapabilities", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function getCapabilities(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("getCapabilitiesReturn")> IMCapabilities
            Dim results() As Object = Me.Invoke("getCapabilities", New Object() {pSvcSessionId})
            Return CType(results(0), IMCapabilities)
        End Function

        Public Function BegingetCapabilities(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCapabilities", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function EndgetCapabilities(ByVal asyncResult As System.IAsyncResult) As IMCapabilities
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMCapabilities)
        End Function

        ''' <summary>
        ''' Shares the IMResult type with hangup, stop, record and others; callers distinguish
        ''' outcomes by the object's content, not its type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getStatus", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function getStatus(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("getStatusReturn")> IMResult
            Dim results() As Object = Me.Invoke("getStatus", New Object() {pSvcSessionId})
            Return CType(results(0), IMResult)
        End Function

        Public Function BegingetStatus(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getStatus", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function EndgetStatus(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' Four positional string arguments; the order session, phone number, message, offset must
        ''' be kept both here and in the argument array or values land in the wrong SOAP elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("play", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function play(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal pOffset As String) As <System.Xml.Serialization.SoapElementAttribute("playReturn")> IMPlayResult
            ' pOffset is sent as a string, so no numeric range check happens on the client; for
            ' example an offset of "0" and one of "abc" both go out unchanged and only the server
            ' decides what is valid.
            Dim results() As Object = Me.Invoke("play", New Object() {pSvcSessionId, pPhoneNumber, pMessageId, pOffset})
            Return CType(results(0), IMPlayResult)
        End Function

        Public Function Beginplay(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal pOffset As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("play", New Object() {pSvcSessionId, pPhoneNumber, pMessageId, pOffset}, callback, asyncState)
        End Function

        Public Function Endplay(ByVal asyncResult As System.IAsyncResult) As IMPlayResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMPlayResult)
        End Function

        ''' <summary>
        ''' Returns the dedicated IMFastForwardResult type read from the fastforwardReturn element,
        ''' rather than the shared IMResult.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function fastforward(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("fastforwardReturn")> IMFastForwardResult
            ' The literal "fastforward" names this .NET method for the base class's metadata
            ' lookup, so renaming the method means changing this string as well.
            Dim results() As Object = Me.Invoke("fastforward", New Object() {pSvcSessionId})
            Return CType(results(0), IMFastForwardResult)
        End Function

        Public Function Beginfastforward(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("fastforward", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endfastforward(ByVal asyncResult As System.IAsyncResult) As IMFastForwardResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMFastForwardResult)
        End Function

        ''' <summary>
        ''' Mirrors fastforward with its own result type IMFastBackwardResult and return element
        ''' fastbackwardReturn.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function fastbackward(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("fastbackwardReturn")> IMFastBackwardResult
            ' As above, "fastbackward" must stay equal to the method name for the metadata lookup
            ' to succeed.
            Dim results() As Object = Me.Invoke("fastbackward", New Object() {pSvcSessionId})
            Return CType(results(0), IMFastBackwardResult)
        End Function

        Public Function Beginfastbackward(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("fastbackward", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endfastbackward(ByVal asyncResult As System.IAsyncResult) As IMFastBackwardResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMFastBackwardResult)
        End Function

        ''' <summary>
        ''' Square brackets are needed because Stop is a Visual Basic keyword; the brackets are not
        ''' part of the name, so the string passed to Invoke is plain "stop".
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("stop", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function [stop](ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("stopReturn")> IMResult
            Dim results() As Object = Me.Invoke("stop", New Object() {pSvcSessionId})
            Return CType(results(0), IMResult)
        End Function

        Public Function Beginstop(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("stop", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endstop(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' Returns IMPauseResult, a type separate from the stop result, read from the pauseReturn
        ''' element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("pause", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function pause(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("pauseReturn")> IMPauseResult
            Dim results() As Object = Me.Invoke("pause", New Object() {pSvcSessionId})
            Return CType(results(0), IMPauseResult)
        End Function

        Public Function Beginpause(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("pause", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endpause(ByVal asyncResult As System.IAsyncResult) As IMPauseResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMPauseResult)
        End Function

        ''' <summary>
        ''' Sends a phone number alongside the session string; neither is validated here, and the
        ''' result comes back as a generic IMResult.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("record", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function record(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String) As <System.Xml.Serialization.SoapElementAttribute("recordReturn")> IMResult
            Dim results() As Object = Me.Invoke("record", New Object() {pSvcSessionId, pPhoneNumber})
            Return CType(results(0), IMResult)
        End Function

        Public Function Beginrecord(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("record", New Object() {pSvcSessionId, pPhoneNumber}, callback, asyncState)
        End Function

        Public Function Endrecord(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' Three positional strings in the order session, phone number, message id; swapping
        ''' pPhoneNumber and pMessageId compiles cleanly but sends each value under the other's
        ''' element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("forward", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function forward(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String) As <System.Xml.Serialization.SoapElementAttribute("forwardReturn")> IMResult
            Dim results() As Object = Me.Invoke("forward", New Object() {pSvcSessionId, pPhoneNumber, pMessageId})
            Return CType(results(0), IMResult)
        End Function

        Public Function Beginforward(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("forward", New Object() {pSvcSessionId, pPhoneNumber, pMessageId}, callback, asyncState)
        End Function

        Public Function Endforward(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' Takes only the session string and returns IMResult; which message or recording it acts
        ''' on is not passed by this client, so the server must infer it from the session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("append", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function append(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("appendReturn")> IMResult
            Dim results() As Object = Me.Invoke("append", New Object() {pSvcSessionId})
            Return CType(results(0), IMResult)
        End Function

        Public Function Beginappend(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("append", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endappend(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' pDestinations is an array of IMDestination serialized as a SOAP-encoded array;
        ''' IMDestination is listed in the class-level SoapInclude entries so its instances
        ''' serialize correctly. A zero-length array is sent as an empty array, while Nothing is
        ''' sent as a null element, and the server may treat the two differently.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("send", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function send(ByVal pSvcSessionId As String, ByVal pDestinations() As IMDestination, ByVal pHeaders As IMSendHeaders) As <System.Xml.Serialization.SoapElementAttribute("sendReturn")> IMSendResult
            ' The array is placed in the argument list as one element; the serializer writes it as
            ' a single array parameter, not as separate arguments per destination.
            Dim results() As Object = Me.Invoke("send", New Object() {pSvcSessionId, pDestinations, pHeaders})
            Return CType(results(0), IMSendResult)
        End Function

        Public Function Beginsend(ByVal pSvcSessionId As String, ByVal pDestinations() As IMDestination, ByVal pHeaders As IMSendHeaders, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("send", New Object() {pSvcSessionId, pDestinations, pHeaders}, callback, asyncState)
        End Function

        Public Function Endsend(ByVal asyncResult As System.IAsyncResult) As IMSendResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMSendResult)
        End Function

        ''' <summary>
        ''' Adds a message id before the destinations and headers; the reply type
        ''' IMForwardNoHeaderResult has item type IMForwardNoHeaderResultItem registered at class
        ''' level for deserialization.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function forwardNoHeader(ByVal pSvcSessionId As String, ByVal pMessageId As String, ByVal pDestinations() As IMDestination, ByVal pHeaders As IMSendHeaders) As <System.Xml.Serialization.SoapElementAttribute("forwardNoHeaderReturn")> IMForwardNoHeaderResult
            ' The argument order session, message id, destinations, headers differs from send,
            ' which has no message id and puts destinations second; keep this order when editing
            ' either method.
            Dim results() As Object = Me.Invoke("forwardNoHeader", New Object() {pSvcSessionId, pMessageId, pDestinations, pHeaders})
            Return CType(results(0), IMForwardNoHeaderResult)
        End Function

        Public Function BeginforwardNoHeader(ByVal pSvcSessionId As String, ByVal pMessageId As String, ByVal pDestinations() As IMDestination, ByVal pHeaders As IMSendHeaders, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("forwardNoHeader", New Object() {pSvcSessionId, pMessageId, pDestinations, pHeaders}, callback, asyncState)
        End Function

        Public Function EndforwardNoHeader(ByVal asyncResult As System.IAsyncResult) As IMForwardNoHeaderResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMForwardNoHeaderResult)
        End Function

        ''' <summary>
        ''' Takes only the session string; cancellation is a separate SOAP request, so it cannot
        ''' interrupt a blocking call already waiting on this same thread.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("cancel", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function cancel(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("cancelReturn")> IMResult
            Dim results() As Object = Me.Invoke("cancel", New Object() {pSvcSessionId})
            Return CType(results(0), IMResult)
        End Function

        Public Function Begincancel(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("cancel", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function Endcancel(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' pBlocking is a Boolean boxed into the argument array and sent as an encoded boolean; the
        ''' client itself does not wait any differently based on its value, since Invoke blocks
        ''' until the reply arrives either way.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("callback", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function callback(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal pBlocking As Boolean) As <System.Xml.Serialization.SoapElementAttribute("callbackReturn")> IMResult
            Dim results() As Object = Me.Invoke("callback", New Object() {pSvcSessionId, pPhoneNumber, pMessageId, pBlocking})
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' Inside this method the name callback refers to the AsyncCallback parameter, not to the
        ''' callback function, because the parameter shadows the class member; the value passed to
        ''' BeginInvoke is therefore the completion delegate, as it should be for the base call.
        ''' </summary>
        Public Function Begincallback(ByVal pSvcSessionId As String, ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal pBlocking As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("callback", New Object() {pSvcSessionId, pPhoneNumber, pMessageId, pBlocking}, callback, asyncState)
        End Function

        Public Function Endcallback(ByVal asyncResult As System.IAsyncResult) As IMResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMResult)
        End Function

        ''' <summary>
        ''' pFilters is an array of IMMsgType values; the reply is IMMsgCounters, so a caller gets
        ''' counts back here and reads the actual headers separately through getMessages.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("loadMessages", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function loadMessages(ByVal pSvcSessionId As String, ByVal pFilters() As IMMsgType) As <System.Xml.Serialization.SoapElementAttribute("loadMessagesReturn")> IMMsgCounters
            Dim results() As Object = Me.Invoke("loadMessages", New Object() {pSvcSessionId, pFilters})
            Return CType(results(0), IMMsgCounters)
        End Function

        Public Function BeginloadMessages(ByVal pSvcSessionId As String, ByVal pFilters() As IMMsgType, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("loadMessages", New Object() {pSvcSessionId, pFilters}, callback, asyncState)
        End Function

        Public Function EndloadMessages(ByVal asyncResult As System.IAsyncResult) As IMMsgCounters
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMMsgCounters)
        End Function

        ''' <summary>
        ''' Returns the same IMMsgCounters type as loadMessages but sends no filter array, making it
        ''' a read of counters without a new filter.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCounters", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function getCounters(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("getCountersReturn")> IMMsgCounters
            Dim results() As Object = Me.Invoke("getCounters", New Object() {pSvcSessionId})
            Return CType(results(0), IMMsgCounters)
        End Function

        Public Function BegingetCounters(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCounters", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function EndgetCounters(ByVal asyncResult As System.IAsyncResult) As IMMsgCounters
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMMsgCounters)
        End Function

        ''' <summary>
        ''' pIndex and pNbItems are boxed integers sent as they stand; for example pIndex 10 with
        ''' pNbItems 5 asks the server for a slice of up to five headers starting at that index,
        ''' with no local bounds check for negative or oversized values.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getMessages", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function getMessages(ByVal pSvcSessionId As String, ByVal pIndex As Integer, ByVal pNbItems As Integer) As <System.Xml.Serialization.SoapElementAttribute("getMessagesReturn")> IMMsgHeader()
            Dim results() As Object = Me.Invoke("getMessages", New Object() {pSvcSessionId, pIndex, pNbItems})
            ' The reply converts to an IMMsgHeader array; the server may return fewer items than
            ' pNbItems, and an absent array comes back as Nothing, so callers should check before
            ' indexing.
            Return CType(results(0), IMMsgHeader())
        End Function

        Public Function BegingetMessages(ByVal pSvcSessionId As String, ByVal pIndex As Integer, ByVal pNbItems As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getMessages", New Object() {pSvcSessionId, pIndex, pNbItems}, callback, asyncState)
        End Function

        Public Function EndgetMessages(ByVal asyncResult As System.IAsyncResult) As IMMsgHeader()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMMsgHeader())
        End Function

        ''' <summary>
        ''' Sends the identifier list as one string array parameter; an empty array is still sent as
        ''' a request, and no result is returned, so success is known only by the absence of an
        ''' exception.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("deleteMessages", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Sub deleteMessages(ByVal pSvcSessionId As String, ByVal pMessageIdList() As String)
            Me.Invoke("deleteMessages", New Object() {pSvcSessionId, pMessageIdList})
        End Sub

        Public Function BegindeleteMessages(ByVal pSvcSessionId As String, ByVal pMessageIdList() As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("deleteMessages", New Object() {pSvcSessionId, pMessageIdList}, callback, asyncState)
        End Function

        Public Sub EnddeleteMessages(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Takes only the session string and returns nothing; since the request carries no list of
        ''' identifiers, its scope is decided by the server from the session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("deleteAllMessages", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Sub deleteAllMessages(ByVal pSvcSessionId As String)
            Me.Invoke("deleteAllMessages", New Object() {pSvcSessionId})
        End Sub

        Public Function BegindeleteAllMessages(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("deleteAllMessages", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Sub EnddeleteAllMessages(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

        ''' <summary>
        ''' Returns a String array, not a single string, so one message id can map to several
        ''' entries; the array may be empty or Nothing depending on the reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getMessageUrl", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function getMessageUrl(ByVal pSvcSessionId As String, ByVal pMessageId As String) As <System.Xml.Serialization.SoapElementAttribute("getMessageUrlReturn")> String()
            Dim results() As Object = Me.Invoke("getMessageUrl", New Object() {pSvcSessionId, pMessageId})
            Return CType(results(0), String())
        End Function

        Public Function BegingetMessageUrl(ByVal pSvcSessionId As String, ByVal pMessageId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getMessageUrl", New Object() {pSvcSessionId, pMessageId}, callback, asyncState)
        End Function

        Public Function EndgetMessageUrl(ByVal asyncResult As System.IAsyncResult) As String()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String())
        End Function

        ''' <summary>
        ''' Sends only the session string and receives an IMGetResult instead of a bare string
        ''' array, so the caller reads any address from the result object.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getDraftUrl", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function getDraftUrl(ByVal pSvcSessionId As String) As <System.Xml.Serialization.SoapElementAttribute("getDraftUrlReturn")> IMGetResult
            Dim results() As Object = Me.Invoke("getDraftUrl", New Object() {pSvcSessionId})
            Return CType(results(0), IMGetResult)
        End Function

        Public Function BegingetDraftUrl(ByVal pSvcSessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getDraftUrl", New Object() {pSvcSessionId}, callback, asyncState)
        End Function

        Public Function EndgetDraftUrl(ByVal asyncResult As System.IAsyncResult) As IMGetResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), IMGetResult)
        End Function

        ''' <summary>
        ''' Takes no arguments and returns a MailNotifEvent read from an element with the same name
        ''' as the operation, unlike the nameReturn pattern used elsewhere.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("e_MailNotif", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function e_MailNotif() As <System.Xml.Serialization.SoapElementAttribute("e_MailNotif")> MailNotifEvent
            ' New Object(-1) {} creates a zero-length array, because Visual Basic array bounds
            ' give the upper index, and -1 means no elements; the base class requires an array
            ' even when the method has no parameters.
            Dim results() As Object = Me.Invoke("e_MailNotif", New Object(-1) {})
            Return CType(results(0), MailNotifEvent)
        End Function

        Public Function Begine_MailNotif(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_MailNotif", New Object(-1) {}, callback, asyncState)
        End Function

        Public Function Ende_MailNotif(ByVal asyncResult As System.IAsyncResult) As MailNotifEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), MailNotifEvent)
        End Function

        ''' <summary>
        ''' Same shape as e_MailNotif: no arguments, a zero-length argument array, and a reply
        ''' element named after the operation, here carrying a MailBoxStateEvent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("e_MailBoxState", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function e_MailBoxState() As <System.Xml.Serialization.SoapElementAttribute("e_MailBoxState")> MailBoxStateEvent
            Dim results() As Object = Me.Invoke("e_MailBoxState", New Object(-1) {})
            Return CType(results(0), MailBoxStateEvent)
        End Function

        Public Function Begine_MailBoxState(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_MailBoxState", New Object(-1) {}, callback, asyncState)
        End Function

        Public Function Ende_MailBoxState(ByVal asyncResult As System.IAsyncResult) As MailBoxStateEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), MailBoxStateEvent)
        End Function

        ''' <summary>
        ''' Sends one ModifyVoiceMail object and reads an AlcStatus from the status element, the
        ''' same result type as subscribe and unsubscribe.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function modifyVoiceMail(ByVal invoke As ModifyVoiceMail) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' Me.Invoke is again needed because the parameter named invoke hides the base method
            ' inside this body.
            Dim results() As Object = Me.Invoke("modifyVoiceMail", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginmodifyVoiceMail(ByVal invoke As ModifyVoiceMail, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("modifyVoiceMail", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndmodifyVoiceMail(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' Same shape as modifyVoiceMail, taking a NotifyVoiceMail object and returning AlcStatus;
        ''' the two types are serialized independently, so changing one does not affect the other's
        ''' wire format.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function notifyVoiceMail(ByVal invoke As NotifyVoiceMail) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("notifyVoiceMail", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginnotifyVoiceMail(ByVal invoke As NotifyVoiceMail, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("notifyVoiceMail", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndnotifyVoiceMail(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' The parameter is named sessionId instead of pSvcSessionId, which matters in RPC style
        ''' because the element sent on the wire takes this parameter name; the reply is read from
        ''' an element named result.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function getMailBox(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> GetMailBoxResult
            Dim results() As Object = Me.Invoke("getMailBox", New Object() {sessionId})
            Return CType(results(0), GetMailBoxResult)
        End Function

        Public Function BegingetMailBox(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getMailBox", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function EndgetMailBox(ByVal asyncResult As System.IAsyncResult) As GetMailBoxResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), GetMailBoxResult)
        End Function

        ''' <summary>
        ''' Pairs with getMailBox but takes a SetMailBoxInvoke object rather than the
        ''' GetMailBoxResult type, so a caller that edits read values must copy them into a new
        ''' invoke object before sending.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/messaging", ResponseNamespace:="http://xmlapi.lormevan.com/messaging")>
        Public Function setMailBox(ByVal invoke As SetMailBoxInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("setMailBox", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginsetMailBox(ByVal invoke As SetMailBoxInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setMailBox", New Object() {invoke}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Like every End method here, it must be given the IAsyncResult from the matching Begin
        ''' call on this instance, and it rethrows any fault from the background request before the
        ''' cast.
        ''' </summary>
        Public Function EndsetMailBox(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function
    End Class

End Namespace

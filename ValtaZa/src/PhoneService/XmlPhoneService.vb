' Acts as a client proxy for a SOAP RPC phone-control web service. Most public methods pack their
' arguments into an object array and hand it to the inherited SoapHttpClientProtocol.Invoke or
' BeginInvoke under the method's own name. Where a result is declared, they cast the first element
' of the returned array to that type. Operations come as triples: a blocking call plus a Begin/End
' pair for the IAsyncResult pattern, where End must receive the IAsyncResult that its Begin
' returned. Most calls carry a sessionId string that the caller supplies, since no session value
' is kept on the instance. The Url set in the constructor, along with the inherited protocol
' settings, is the only state that the calls share.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace PhoneService
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these thin wrappers, and
    ''' DesignerCategory("code") keeps the class out of the component designer. WebServiceBinding
    ''' names the SOAP binding and its namespace, which the RPC method attributes below belong to.
    ''' The SoapInclude entries register Key, CallLogElt, ItemMod, CallInfo, PhoneBookElt and Call
    ''' with the SOAP-encoded serializer, so instances of those types can be written and read where
    ''' a message part is declared with a more general type. Dropping one makes the serializer
    ''' reject such a payload as an unexpected type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="XmlPhoneServiceSoap", [Namespace]:="http://xmlapi.lormevan.com/phone"),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(Key)),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(CallLogElt)),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(ItemMod)),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(CallInfo)),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(PhoneBookElt)),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType([Call]))>  _
    Public Class XmlPhoneService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Builds a proxy aimed at a default endpoint. Invoke reads Url each time a request is
        ''' sent, so a caller targeting another server assigns Url after construction and before the
        ''' first call; later calls then go to the new address.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Nothing else in this class writes Url, so every request goes to this default unless
            ' the caller replaces it.
            Me.Url = "http://localhost:8080/services/XmlPhone"
        End Sub
        
        ''' <summary>
        ''' The first attribute argument becomes the SOAPAction header, and RequestNamespace and
        ''' ResponseNamespace qualify the RPC wrapper elements. The ResponseNamespace literal is
        ''' split with &amp; _ but concatenates to the same namespace as the request, so replies
        ''' must come back in that namespace to be read.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("login", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function login(ByVal invoke As UserLogin) As AlcLogonResult
            ' Invoke looks up the metadata for the method named "login" on this class, serializes
            ' the single UserLogin as the only RPC parameter, and blocks until the reply arrives.
            ' A SOAP fault in the reply surfaces as a SoapException here, and transport failures
            ' surface as WebException.
            Dim results() As Object = Me.Invoke("login", New Object() {invoke})
            ' Invoke returns the return value at index 0, followed by any out parameters, and this
            ' operation has none. Login declares no SoapElement name for its return, so the
            ' serializer's default return element name is what it reads. If results(0) is Nothing,
            ' the cast passes Nothing through for a reference type.
            Return CType(results(0),AlcLogonResult)
        End Function
        
        ''' <summary>
        ''' Sends the same request without blocking. The callback runs when the reply is ready, and
        ''' asyncState travels back on the IAsyncResult. The returned IAsyncResult must later be
        ''' passed to Endlogin to collect the result.
        ''' </summary>
        Public Function Beginlogin(ByVal invoke As UserLogin, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("login", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function Endlogin(ByVal asyncResult As System.IAsyncResult) As AlcLogonResult
            ' EndInvoke waits if the request is still in flight and rethrows any fault or
            ' transport error raised during the background call. Errors from Beginlogin therefore
            ' show up only when this End method runs.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcLogonResult)
        End Function
        
        ''' <summary>
        ''' Like login, logout declares no SoapElement name for its return value, unlike most of the
        ''' status-returning operations below, which name it "status". Adding or changing that
        ''' attribute changes which response element is deserialized.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("logout", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function logout(ByVal sessionId As String) As AlcStatus
            ' The sessionId goes to the serializer unchecked, so Nothing or an empty string is
            ' sent as is, and any rejection comes back as a status or a fault from the server.
            Dim results() As Object = Me.Invoke("logout", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function Beginlogout(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The argument array built here must hold the same values in the same order as the
            ' synchronous logout, because both resolve to the single "logout" metadata entry.
            Return Me.BeginInvoke("logout", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function Endlogout(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            ' Call only once per IAsyncResult from Beginlogout. Passing a handle from a different
            ' Begin method mixes up the expected result types.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' SoapElement("status") on the return tells the serializer which response element carries
        ''' the AlcStatus. Many operations in this class share that name, so a reply for any of them
        ''' is read the same way.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("subscribe", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function subscribe(ByVal invoke As SubscribeInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' SubscribeInvoke travels as a single RPC parameter element, so all of its fields are
            ' nested inside one part rather than sent as separate arguments.
            Dim results() As Object = Me.Invoke("subscribe", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function Beginsubscribe(ByVal invoke As SubscribeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts subscribe asynchronously. Control returns at once with the IAsyncResult,
            ' which has to reach Endsubscribe for the status to be read and any fault raised.
            Return Me.BeginInvoke("subscribe", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function Endsubscribe(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Takes only the session id, the same shape as logout, but names its return "status"
        ''' explicitly where logout uses the default name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("unsubscribe", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function unsubscribe(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' Sends one string parameter. The server decides from that id alone which subscription
            ' to drop, since no other data goes with the request.
            Dim results() As Object = Me.Invoke("unsubscribe", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function Beginunsubscribe(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("unsubscribe", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function Endunsubscribe(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' The return here is named "result" rather than "status". Query-style operations in this
        ''' class use that name for a typed payload instead of a plain status.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getPhoneCapabilities", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getPhoneCapabilities(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcPhoneCapabilities
            ' Invoke deserializes the "result" element into AlcPhoneCapabilities using that type's
            ' own serialization attributes. The cast on the next line only narrows the Object that
            ' Invoke hands back.
            Dim results() As Object = Me.Invoke("getPhoneCapabilities", New Object() {sessionId})
            Return CType(results(0),AlcPhoneCapabilities)
        End Function
        
        Public Function BegingetPhoneCapabilities(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getPhoneCapabilities", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetPhoneCapabilities(ByVal asyncResult As System.IAsyncResult) As AlcPhoneCapabilities
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcPhoneCapabilities)
        End Function
        
        ''' <summary>
        ''' Same shape as getPhoneCapabilities, with only the session id going in. The reply element
        ''' "result" is read as AlcTelephonyCapabilities instead.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getTelephonyCapabilities", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getTelephonyCapabilities(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcTelephonyCapabilities
            ' The operation name string must match the method name exactly. A typo would make
            ' Invoke fail to find the metadata before anything is sent.
            Dim results() As Object = Me.Invoke("getTelephonyCapabilities", New Object() {sessionId})
            Return CType(results(0),AlcTelephonyCapabilities)
        End Function
        
        Public Function BegingetTelephonyCapabilities(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getTelephonyCapabilities", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetTelephonyCapabilities(ByVal asyncResult As System.IAsyncResult) As AlcTelephonyCapabilities
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcTelephonyCapabilities)
        End Function
        
        ''' <summary>
        ''' ChangePassword is sent as one encoded object. Whatever fields it holds are serialized by
        ''' the encoded SOAP serializer into the request body, and the outcome comes back as a
        ''' "status" element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("changePassword", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function changePassword(ByVal invoke As ChangePassword) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' No sessionId is passed separately here, so any session context has to be inside the
            ' ChangePassword object.
            Dim results() As Object = Me.Invoke("changePassword", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginchangePassword(ByVal invoke As ChangePassword, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("changePassword", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndchangePassword(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Takes a NomadLogin object rather than a UserLogin, and returns an AlcStatus named
        ''' "status" rather than the AlcLogonResult that login returns.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("nomadLogin", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function nomadLogin(ByVal invoke As NomadLogin) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' The single invoke object becomes the only RPC part; its member values decide what
            ' the server does.
            Dim results() As Object = Me.Invoke("nomadLogin", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginnomadLogin(ByVal invoke As NomadLogin, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("nomadLogin", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndnomadLogin(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' nomadLogout takes only a session id, mirroring the logout shape, but unlike logout it
        ''' names its return "status" explicitly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("nomadLogout", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function nomadLogout(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("nomadLogout", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginnomadLogout(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("nomadLogout", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndnomadLogout(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' getCallLog takes a GetCallLogInvoke and returns a CallLogResult under the name "result".
        ''' The CallLogElt entry in the class-level SoapInclude list lets log element objects inside
        ''' that payload be deserialized.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCallLog", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getCallLog(ByVal invoke As GetCallLogInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> CallLogResult
            ' The full reply body is deserialized before Invoke returns, so a large log is held in
            ' memory in one piece. There is no paging at this layer beyond what GetCallLogInvoke
            ' carries.
            Dim results() As Object = Me.Invoke("getCallLog", New Object() {invoke})
            Return CType(results(0),CallLogResult)
        End Function
        
        Public Function BegingetCallLog(ByVal invoke As GetCallLogInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCallLog", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndgetCallLog(ByVal asyncResult As System.IAsyncResult) As CallLogResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),CallLogResult)
        End Function
        
        ''' <summary>
        ''' Returns an NbUCallResult under "result", the same return naming as the other typed
        ''' queries.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getNbUnansweredCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getNbUnansweredCall(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> NbUCallResult
            ' Only the session id is sent, so the count that comes back is whatever the server
            ' computes for that session.
            Dim results() As Object = Me.Invoke("getNbUnansweredCall", New Object() {sessionId})
            Return CType(results(0),NbUCallResult)
        End Function
        
        Public Function BegingetNbUnansweredCall(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getNbUnansweredCall", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetNbUnansweredCall(ByVal asyncResult As System.IAsyncResult) As NbUCallResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),NbUCallResult)
        End Function
        
        ''' <summary>
        ''' ModifyCallLog is one encoded object. The ItemMod type registered through SoapInclude on
        ''' the class lets modification items inside it be written by the serializer.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("modifyCallLog", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function modifyCallLog(ByVal invoke As ModifyCallLog) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' The reply is a status only. Any change made to the log has to be read back with
            ' getCallLog.
            Dim results() As Object = Me.Invoke("modifyCallLog", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginmodifyCallLog(ByVal invoke As ModifyCallLog, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("modifyCallLog", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndmodifyCallLog(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' deleteCallLog takes a DeleteCallLog object, while deleteAllCallLog below takes just a
        ''' session id. Deleting selected entries needs the object form.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("deleteCallLog", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function deleteCallLog(ByVal invoke As DeleteCallLog) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("deleteCallLog", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegindeleteCallLog(ByVal invoke As DeleteCallLog, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("deleteCallLog", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EnddeleteCallLog(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Sends no selection at all, only the session id, so the request carries nothing that
        ''' could narrow which entries the server removes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("deleteAllCallLog", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function deleteAllCallLog(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("deleteAllCallLog", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegindeleteAllCallLog(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("deleteAllCallLog", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EnddeleteAllCallLog(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' notifyCallLog takes a NotifyCallLog object and reads back a "status" element, the same
        ''' return handling as the other log changes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("notifyCallLog", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function notifyCallLog(ByVal invoke As NotifyCallLog) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("notifyCallLog", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginnotifyCallLog(ByVal invoke As NotifyCallLog, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("notifyCallLog", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndnotifyCallLog(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' getSDK takes only the session id and returns an SDKResult named "result". createSDK,
        ''' modifySDK and deleteSDK below each take their own request object.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getSDK", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getSDK(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> SDKResult
            Dim results() As Object = Me.Invoke("getSDK", New Object() {sessionId})
            Return CType(results(0),SDKResult)
        End Function
        
        Public Function BegingetSDK(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getSDK", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetSDK(ByVal asyncResult As System.IAsyncResult) As SDKResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),SDKResult)
        End Function
        
        ''' <summary>
        ''' CreateSDK is serialized as the single RPC part, and only an AlcStatus comes back.
        ''' Nothing created on the server is returned to the caller here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("createSDK", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function createSDK(ByVal invoke As CreateSDK) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("createSDK", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegincreateSDK(ByVal invoke As CreateSDK, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("createSDK", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndcreateSDK(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' The .NET method and the wire operation are both named modifySDK, but the parameter type
        ''' is SetSDK. Passing it sends that object under the RPC part named invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("modifySDK", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function modifySDK(ByVal invoke As SetSDK) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' The string passed to Invoke is "modifySDK", the method's own name, not the parameter
            ' type's name. Renaming the method without updating this string breaks the lookup.
            Dim results() As Object = Me.Invoke("modifySDK", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginmodifySDK(ByVal invoke As SetSDK, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("modifySDK", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndmodifySDK(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' deleteSDK sends a DeleteSDK object and reads a "status" reply, the same pattern as the
        ''' other SDK changes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("deleteSDK", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function deleteSDK(ByVal invoke As DeleteSDK) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("deleteSDK", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegindeleteSDK(ByVal invoke As DeleteSDK, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("deleteSDK", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EnddeleteSDK(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' getPhoneBook takes a GetPhoneBookInvoke and returns a PhoneBookResult. PhoneBookElt is
        ''' registered on the class through SoapInclude so that directory entries inside it can be
        ''' deserialized.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getPhoneBook", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getPhoneBook(ByVal invoke As GetPhoneBookInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> PhoneBookResult
            ' The whole PhoneBookResult arrives in one response. Any limits on how many entries
            ' come back are set by fields of the request object, not by this method.
            Dim results() As Object = Me.Invoke("getPhoneBook", New Object() {invoke})
            Return CType(results(0),PhoneBookResult)
        End Function
        
        Public Function BegingetPhoneBook(ByVal invoke As GetPhoneBookInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getPhoneBook", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndgetPhoneBook(ByVal asyncResult As System.IAsyncResult) As PhoneBookResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),PhoneBookResult)
        End Function
        
        ''' <summary>
        ''' activateForward carries its settings in a SetForwardInvoke. cancelForward below needs
        ''' only the session id, and setForwardState further down uses yet another shape.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("activateForward", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function activateForward(ByVal invoke As SetForwardInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("activateForward", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginactivateForward(ByVal invoke As SetForwardInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("activateForward", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndactivateForward(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Sends only the session id, so any forward that was set earlier is identified on the
        ''' server side from the session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("cancelForward", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function cancelForward(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("cancelForward", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegincancelForward(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("cancelForward", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndcancelForward(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' The return element here is named "getStaticStateReturn" rather than "result". If the
        ''' server replies with a differently named element, it is not mapped into AlcStaticState.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getStaticState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getStaticState(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("getStaticStateReturn")> AlcStaticState
            ' Invoke uses the return name from the attribute above to locate the AlcStaticState in
            ' the response. The cast on the next line does not look at element names.
            Dim results() As Object = Me.Invoke("getStaticState", New Object() {sessionId})
            Return CType(results(0),AlcStaticState)
        End Function
        
        Public Function BegingetStaticState(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getStaticState", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetStaticState(ByVal asyncResult As System.IAsyncResult) As AlcStaticState
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStaticState)
        End Function
        
        ''' <summary>
        ''' Returns a NomadicStateResult named "result", taking only the session id. nomadLogin and
        ''' nomadLogout above use the same session id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getNomadicState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getNomadicState(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> NomadicStateResult
            Dim results() As Object = Me.Invoke("getNomadicState", New Object() {sessionId})
            Return CType(results(0),NomadicStateResult)
        End Function
        
        Public Function BegingetNomadicState(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getNomadicState", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetNomadicState(ByVal asyncResult As System.IAsyncResult) As NomadicStateResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),NomadicStateResult)
        End Function
        
        ''' <summary>
        ''' The SOAPAction header here is the shared value "privateCommand", while the RPC body
        ''' element still comes from the method name. The header therefore does not distinguish this
        ''' operation from the other privateCommand ones; only the body element name differs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function activateDynamicRouting(ByVal invoke As ActivateDynamicRoutingInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' Passes "activateDynamicRouting" to Invoke, which locates this method's metadata by
            ' that name. The SOAPAction value in the attribute does not affect that lookup.
            Dim results() As Object = Me.Invoke("activateDynamicRouting", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginactivateDynamicRouting(ByVal invoke As ActivateDynamicRoutingInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("activateDynamicRouting", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndactivateDynamicRouting(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Also sent with the "privateCommand" SOAPAction. Only the body element name
        ''' cancelDynamicRouting and its lone sessionId part separate it from activateDynamicRouting
        ''' on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function cancelDynamicRouting(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("cancelDynamicRouting", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegincancelDynamicRouting(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("cancelDynamicRouting", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndcancelDynamicRouting(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' A third "privateCommand" operation, which reads a DynamicRoutingResult from a "result"
        ''' element instead of a status.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getDynamicRouting(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> DynamicRoutingResult
            ' The reply type comes from the declared return type, so the same SOAPAction header
            ' can yield different result types depending on which method is called.
            Dim results() As Object = Me.Invoke("getDynamicRouting", New Object() {sessionId})
            Return CType(results(0),DynamicRoutingResult)
        End Function
        
        Public Function BegingetDynamicRouting(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getDynamicRouting", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetDynamicRouting(ByVal asyncResult As System.IAsyncResult) As DynamicRoutingResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),DynamicRoutingResult)
        End Function
        
        ''' <summary>
        ''' activateDoNotDisturb and cancelDoNotDisturb each take only the session id.
        ''' setDoNotDisturbState further down does the same job with an explicit Boolean.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("activateDoNotDisturb", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function activateDoNotDisturb(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("activateDoNotDisturb", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginactivateDoNotDisturb(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("activateDoNotDisturb", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndactivateDoNotDisturb(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Same request shape as activateDoNotDisturb; the body element name is the only difference
        ''' on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("cancelDoNotDisturb", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function cancelDoNotDisturb(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("cancelDoNotDisturb", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegincancelDoNotDisturb(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("cancelDoNotDisturb", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndcancelDoNotDisturb(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' makeCall carries the call details inside a MakeCallInvoke object. The reply is just an
        ''' AlcStatus, so any call data has to be fetched with getCallInfo or getCallState.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("makeCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function makeCall(ByVal invoke As MakeCallInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' The MakeCallInvoke is one RPC part. Its contents are serialized with the SOAP
            ' encoding rules that the SoapInclude entries on the class extend, including the
            ' registered Call type.
            Dim results() As Object = Me.Invoke("makeCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginmakeCall(ByVal invoke As MakeCallInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("makeCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndmakeCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' takeCall names the call through a TakeCallInvoke, whereas takeCurrentCall below sends no
        ''' call reference at all.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("takeCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function takeCall(ByVal invoke As TakeCallInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("takeCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegintakeCall(ByVal invoke As TakeCallInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("takeCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndtakeCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Only the session id is sent, so which call is answered is left entirely to the server's
        ''' view of that session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("takeCurrentCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function takeCurrentCall(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("takeCurrentCall", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegintakeCurrentCall(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("takeCurrentCall", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndtakeCurrentCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' clearCall takes a ClearCallInvoke identifying the call. The paired clearCurrentCall
        ''' below takes just the session id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("clearCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function clearCall(ByVal invoke As ClearCallInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("clearCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginclearCall(ByVal invoke As ClearCallInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("clearCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndclearCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' With no call reference in the request, the session id alone determines the target.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("clearCurrentCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function clearCurrentCall(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("clearCurrentCall", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginclearCurrentCall(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("clearCurrentCall", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndclearCurrentCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' conferenceCall sends a ConferenceCallInvoke. conferenceCurrentCall below relies on the
        ''' session id alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("conferenceCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function conferenceCall(ByVal invoke As ConferenceCallInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("conferenceCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginconferenceCall(ByVal invoke As ConferenceCallInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("conferenceCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndconferenceCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Session-id-only variant of conferenceCall; its parameter list is identical to the other
        ''' current-call operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("conferenceCurrentCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function conferenceCurrentCall(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("conferenceCurrentCall", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginconferenceCurrentCall(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("conferenceCurrentCall", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndconferenceCurrentCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' transferCall carries its target in a TransferCallInvoke. blindTransferCurrentCall
        ''' further down uses its own request object.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("transferCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function transferCall(ByVal invoke As TransferCallInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("transferCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegintransferCall(ByVal invoke As TransferCallInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("transferCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndtransferCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' The only call-control operation here with a second scalar argument: a Boolean toVM sent
        ''' alongside the session id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("transferCurrentCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function transferCurrentCall(ByVal sessionId As String, ByVal toVM As Boolean) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' The array order sessionId, toVM must match the parameter order in the signature. For
            ' example, New Object() {sessionId, True} serializes as the first part sessionId and
            ' the second part toVM with value true. Swapping them mislabels the values on the
            ' wire.
            Dim results() As Object = Me.Invoke("transferCurrentCall", New Object() {sessionId, toVM})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegintransferCurrentCall(ByVal sessionId As String, ByVal toVM As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The Begin form must build the same two-element array in the same order as the
            ' synchronous call, or the async request differs from the blocking one.
            Return Me.BeginInvoke("transferCurrentCall", New Object() {sessionId, toVM}, callback, asyncState)
        End Function
        
        Public Function EndtransferCurrentCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' holdCall uses a HoldCallInvoke object. holdCurrentCall below sends only the session id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("holdCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function holdCall(ByVal invoke As HoldCallInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("holdCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginholdCall(ByVal invoke As HoldCallInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("holdCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndholdCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Session-id-only hold; a caller that needs to target a specific call uses holdCall
        ''' instead.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("holdCurrentCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function holdCurrentCall(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("holdCurrentCall", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginholdCurrentCall(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("holdCurrentCall", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndholdCurrentCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' The SendDTMF object is sent as the single part. Its digit content is serialized as the
        ''' type defines it, without any length or character check here.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("sendDTMF", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function sendDTMF(ByVal invoke As SendDTMF) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("sendDTMF", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginsendDTMF(ByVal invoke As SendDTMF, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("sendDTMF", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndsendDTMF(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Takes only the session id and returns a status. Nothing in the request says which call
        ''' is meant, beyond the session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("invokeCallBackDuringCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function invokeCallBackDuringCall(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("invokeCallBackDuringCall", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegininvokeCallBackDuringCall(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("invokeCallBackDuringCall", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndinvokeCallBackDuringCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' blindTransferCurrentCall takes a BlindTransferCurrentCall object, unlike the other
        ''' current-call operations, which take only the session id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("blindTransferCurrentCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function blindTransferCurrentCall(ByVal invoke As BlindTransferCurrentCall) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("blindTransferCurrentCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginblindTransferCurrentCall(ByVal invoke As BlindTransferCurrentCall, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("blindTransferCurrentCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndblindTransferCurrentCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' reconnectCall sends a ReconnectCall object and reads back a "status" element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("reconnectCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function reconnectCall(ByVal invoke As ReconnectCall) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("reconnectCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginreconnectCall(ByVal invoke As ReconnectCall, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("reconnectCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndreconnectCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Same shape as invokeCallBackDuringCall: a session id in, a status out.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("invokeIntrudeDuringCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function invokeIntrudeDuringCall(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("invokeIntrudeDuringCall", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegininvokeIntrudeDuringCall(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("invokeIntrudeDuringCall", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndinvokeIntrudeDuringCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' deflectCall passes its details inside a DeflectCall object as the single RPC part.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("deflectCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function deflectCall(ByVal invoke As DeflectCall) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("deflectCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegindeflectCall(ByVal invoke As DeflectCall, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("deflectCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EnddeflectCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' pickupCall sends a PickupCall object. groupPickup below sends only the session id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("pickupCall", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function pickupCall(ByVal invoke As PickupCall) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("pickupCall", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginpickupCall(ByVal invoke As PickupCall, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("pickupCall", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndpickupCall(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' No target is named in the request; the server resolves it from the session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("groupPickup", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function groupPickup(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("groupPickup", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegingroupPickup(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("groupPickup", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgroupPickup(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' getCallInfo takes a GetCallInfo object and returns a CallInfoResult. The CallInfo type
        ''' is registered through SoapInclude on the class so that nested call records can be
        ''' deserialized.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCallInfo", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getCallInfo(ByVal invoke As GetCallInfo) As <System.Xml.Serialization.SoapElementAttribute("result")> CallInfoResult
            ' Only index 0 of the reply array is used because the operation defines no out
            ' parameters.
            Dim results() As Object = Me.Invoke("getCallInfo", New Object() {invoke})
            Return CType(results(0),CallInfoResult)
        End Function
        
        Public Function BegingetCallInfo(ByVal invoke As GetCallInfo, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCallInfo", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndgetCallInfo(ByVal asyncResult As System.IAsyncResult) As CallInfoResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),CallInfoResult)
        End Function
        
        ''' <summary>
        ''' getCallCapabilities and getCurrentCallCapabilities both take only the session id, but
        ''' read different result types, CallCapabilitiesResult and CurrentCallCapabilitiesResult.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCallCapabilities", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getCallCapabilities(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> CallCapabilitiesResult
            Dim results() As Object = Me.Invoke("getCallCapabilities", New Object() {sessionId})
            Return CType(results(0),CallCapabilitiesResult)
        End Function
        
        Public Function BegingetCallCapabilities(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCallCapabilities", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetCallCapabilities(ByVal asyncResult As System.IAsyncResult) As CallCapabilitiesResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),CallCapabilitiesResult)
        End Function
        
        ''' <summary>
        ''' The separate result type means the two capability queries cannot share a response
        ''' handler without converting between types.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCurrentCallCapabilities", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getCurrentCallCapabilities(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> CurrentCallCapabilitiesResult
            Dim results() As Object = Me.Invoke("getCurrentCallCapabilities", New Object() {sessionId})
            Return CType(results(0),CurrentCallCapabilitiesResult)
        End Function
        
        Public Function BegingetCurrentCallCapabilities(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCurrentCallCapabilities", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetCurrentCallCapabilities(ByVal asyncResult As System.IAsyncResult) As CurrentCallCapabilitiesResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),CurrentCallCapabilitiesResult)
        End Function
        
        ''' <summary>
        ''' getCallState returns an AlcCallState under "result". For a push-style counterpart, see
        ''' e_callState below, which takes no arguments.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCallState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getCallState(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcCallState
            Dim results() As Object = Me.Invoke("getCallState", New Object() {sessionId})
            Return CType(results(0),AlcCallState)
        End Function
        
        Public Function BegingetCallState(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCallState", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetCallState(ByVal asyncResult As System.IAsyncResult) As AlcCallState
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcCallState)
        End Function
        
        ''' <summary>
        ''' Returns a DeviceStatusResult, with the session id as the only input.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getDeviceStatus", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getDeviceStatus(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> DeviceStatusResult
            Dim results() As Object = Me.Invoke("getDeviceStatus", New Object() {sessionId})
            Return CType(results(0),DeviceStatusResult)
        End Function
        
        Public Function BegingetDeviceStatus(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getDeviceStatus", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetDeviceStatus(ByVal asyncResult As System.IAsyncResult) As DeviceStatusResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),DeviceStatusResult)
        End Function
        
        ''' <summary>
        ''' Like getStaticState, this operation names its return element with a "Return" suffix,
        ''' "getPhoneSetProgrammingCapabilitiesReturn", rather than "result". That name must match
        ''' the server's reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getPhoneSetProgrammingCapabilities", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getPhoneSetProgrammingCapabilities(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("getPhoneSetProgrammingCapabilitiesReturn")> AlcPhoneSetProgrammingCapabilities
            Dim results() As Object = Me.Invoke("getPhoneSetProgrammingCapabilities", New Object() {sessionId})
            Return CType(results(0),AlcPhoneSetProgrammingCapabilities)
        End Function
        
        Public Function BegingetPhoneSetProgrammingCapabilities(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getPhoneSetProgrammingCapabilities", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetPhoneSetProgrammingCapabilities(ByVal asyncResult As System.IAsyncResult) As AlcPhoneSetProgrammingCapabilities
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcPhoneSetProgrammingCapabilities)
        End Function
        
        ''' <summary>
        ''' setForwardState is a Sub that takes an AlcForwardState and no session id. Any session
        ''' context must be carried inside that object.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("setForwardState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Sub setForwardState(ByVal pForwardState As AlcForwardState)
            ' The result array from Invoke is discarded because nothing is declared as returned.
            ' Faults are still thrown from Invoke, so a failed call is not silent.
            Me.Invoke("setForwardState", New Object() {pForwardState})
        End Sub
        
        Public Function BeginsetForwardState(ByVal pForwardState As AlcForwardState, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Even though the synchronous form returns nothing, the async form still hands back an
            ' IAsyncResult, which must go to EndsetForwardState.
            Return Me.BeginInvoke("setForwardState", New Object() {pForwardState}, callback, asyncState)
        End Function
        
        Public Sub EndsetForwardState(ByVal asyncResult As System.IAsyncResult)
            ' EndInvoke is still required for a void operation. It is where errors from the
            ' background request are raised, and it completes the async call.
            Me.EndInvoke(asyncResult)
        End Sub
        
        ''' <summary>
        ''' A void operation with two parts, sessionId and the Boolean pDoNotDisturbActivated, in
        ''' that order.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("setDoNotDisturbState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Sub setDoNotDisturbState(ByVal sessionId As String, ByVal pDoNotDisturbActivated As Boolean)
            ' For example, New Object() {sessionId, False} sends the flag as false in the second
            ' part. There is no status reply, so only an exception signals failure.
            Me.Invoke("setDoNotDisturbState", New Object() {sessionId, pDoNotDisturbActivated})
        End Sub
        
        Public Function BeginsetDoNotDisturbState(ByVal sessionId As String, ByVal pDoNotDisturbActivated As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setDoNotDisturbState", New Object() {sessionId, pDoNotDisturbActivated}, callback, asyncState)
        End Function
        
        Public Sub EndsetDoNotDisturbState(ByVal asyncResult As System.IAsyncResult)
            ' No value is returned here, but calling EndInvoke surfaces any fault from
            ' BeginsetDoNotDisturbState.
            Me.EndInvoke(asyncResult)
        End Sub
        
        ''' <summary>
        ''' Another "privateCommand" SOAPAction. The personal attendant operations share that header
        ''' with the dynamic routing ones and are told apart only by the body element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function activatePersonalAttendant(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' Sends the session id as the only part and reads a "status" reply.
            Dim results() As Object = Me.Invoke("activatePersonalAttendant", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginactivatePersonalAttendant(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("activatePersonalAttendant", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndactivatePersonalAttendant(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Same header and shape as activatePersonalAttendant. The body element name
        ''' cancelPersonalAttendant is what differs.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function cancelPersonalAttendant(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("cancelPersonalAttendant", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegincancelPersonalAttendant(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("cancelPersonalAttendant", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndcancelPersonalAttendant(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Reads a PersonalAttendantResult under "result" while using the shared "privateCommand"
        ''' header.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getPersonalAttendant(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> PersonalAttendantResult
            Dim results() As Object = Me.Invoke("getPersonalAttendant", New Object() {sessionId})
            Return CType(results(0),PersonalAttendantResult)
        End Function
        
        Public Function BegingetPersonalAttendant(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getPersonalAttendant", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetPersonalAttendant(ByVal asyncResult As System.IAsyncResult) As PersonalAttendantResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),PersonalAttendantResult)
        End Function
        
        ''' <summary>
        ''' setPersonalAttendant sends a SetPersonalAttendant object under the shared
        ''' "privateCommand" header and reads back a status.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function setPersonalAttendant(ByVal invoke As SetPersonalAttendant) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("setPersonalAttendant", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginsetPersonalAttendant(ByVal invoke As SetPersonalAttendant, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setPersonalAttendant", New Object() {invoke}, callback, asyncState)
        End Function
        
        Public Function EndsetPersonalAttendant(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Unlike the rest, this SOAPAction is a full namespace-qualified URI with the operation
        ''' name appended. The method takes no parameters and reads a CallEvent from an element
        ''' named "e_callState".
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/phone/e_callState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function e_callState() As <System.Xml.Serialization.SoapElementAttribute("e_callState")> CallEvent
            ' New Object(-1) {} declares an array with upper bound -1, so its length is 0 and the
            ' request body carries no parameter parts. Invoke still returns an array, and index 0
            ' holds the deserialized CallEvent.
            Dim results() As Object = Me.Invoke("e_callState", New Object(-1) {})
            Return CType(results(0),CallEvent)
        End Function
        
        Public Function Begine_callState(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The async form also sends a zero-length argument array; only the callback and state
            ' differ from the blocking call.
            Return Me.BeginInvoke("e_callState", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Ende_callState(ByVal asyncResult As System.IAsyncResult) As CallEvent
            ' The reply is still read from index 0 even though no arguments were sent, since
            ' return values always lead the results array.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),CallEvent)
        End Function
        
        ''' <summary>
        ''' Same parameterless pattern as e_callState, with the URI-style SOAPAction, reading a
        ''' PhoneStaticStateEvent from "e_phoneStaticState".
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/phone/e_phoneStaticState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function e_phoneStaticState() As <System.Xml.Serialization.SoapElementAttribute("e_phoneStaticState")> PhoneStaticStateEvent
            Dim results() As Object = Me.Invoke("e_phoneStaticState", New Object(-1) {})
            Return CType(results(0),PhoneStaticStateEvent)
        End Function
        
        Public Function Begine_phoneStaticState(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_phoneStaticState", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Ende_phoneStaticState(ByVal asyncResult As System.IAsyncResult) As PhoneStaticStateEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),PhoneStaticStateEvent)
        End Function
        
        ''' <summary>
        ''' A second static-state operation with its own URI-style SOAPAction and element name,
        ''' mapped to the separate type PhoneStaticStateEvent2. The two are not interchangeable when
        ''' casting.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/phone/e_phoneStaticState2", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function e_phoneStaticState2() As <System.Xml.Serialization.SoapElementAttribute("e_phoneStaticState2")> PhoneStaticStateEvent2
            ' The operation name passed here ends in 2, matching the method, so it resolves to
            ' this metadata and not to e_phoneStaticState.
            Dim results() As Object = Me.Invoke("e_phoneStaticState2", New Object(-1) {})
            Return CType(results(0),PhoneStaticStateEvent2)
        End Function
        
        Public Function Begine_phoneStaticState2(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_phoneStaticState2", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Ende_phoneStaticState2(ByVal asyncResult As System.IAsyncResult) As PhoneStaticStateEvent2
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),PhoneStaticStateEvent2)
        End Function
        
        ''' <summary>
        ''' Reads a NomadeStateEvent from "e_nomadeState". The spelling differs from getNomadicState
        ''' and its NomadicStateResult, so the two names must not be swapped.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/phone/e_nomadeState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function e_nomadeState() As <System.Xml.Serialization.SoapElementAttribute("e_nomadeState")> NomadeStateEvent
            Dim results() As Object = Me.Invoke("e_nomadeState", New Object(-1) {})
            Return CType(results(0),NomadeStateEvent)
        End Function
        
        Public Function Begine_nomadeState(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_nomadeState", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Ende_nomadeState(ByVal asyncResult As System.IAsyncResult) As NomadeStateEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),NomadeStateEvent)
        End Function
        
        ''' <summary>
        ''' Parameterless, reading a PersonalAttendantStateEvent from the element
        ''' "e_personalAttendantState".
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/phone/e_personalAttendantState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function e_personalAttendantState() As <System.Xml.Serialization.SoapElementAttribute("e_personalAttendantState")> PersonalAttendantStateEvent
            Dim results() As Object = Me.Invoke("e_personalAttendantState", New Object(-1) {})
            Return CType(results(0),PersonalAttendantStateEvent)
        End Function
        
        Public Function Begine_personalAttendantState(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_personalAttendantState", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Ende_personalAttendantState(ByVal asyncResult As System.IAsyncResult) As PersonalAttendantStateEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),PersonalAttendantStateEvent)
        End Function
        
        ''' <summary>
        ''' The element and operation name "e_unanswdCallNotif" is abbreviated. The string in the
        ''' attribute, the string passed to Invoke and the method name must all stay in step for the
        ''' call to work.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/phone/e_unanswdCallNotif", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function e_unanswdCallNotif() As <System.Xml.Serialization.SoapElementAttribute("e_unanswdCallNotif")> UnansweredCallEvent
            Dim results() As Object = Me.Invoke("e_unanswdCallNotif", New Object(-1) {})
            Return CType(results(0),UnansweredCallEvent)
        End Function
        
        Public Function Begine_unanswdCallNotif(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_unanswdCallNotif", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Ende_unanswdCallNotif(ByVal asyncResult As System.IAsyncResult) As UnansweredCallEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),UnansweredCallEvent)
        End Function
        
        ''' <summary>
        ''' Returns callChangedEvent, a type name starting in lower case. It is used exactly as
        ''' declared in the return, in CType and in the End method.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/phone/e_callChange", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function e_callChange() As <System.Xml.Serialization.SoapElementAttribute("e_callChange")> callChangedEvent
            Dim results() As Object = Me.Invoke("e_callChange", New Object(-1) {})
            Return CType(results(0),callChangedEvent)
        End Function
        
        Public Function Begine_callChange(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_callChange", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function Ende_callChange(ByVal asyncResult As System.IAsyncResult) As callChangedEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),callChangedEvent)
        End Function
        
        ''' <summary>
        ''' Returns AlcCallRecordCapabilities under "result". The recording operations that follow
        ''' each take only the session id.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getCallRecordCapabilities", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getCallRecordCapabilities(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcCallRecordCapabilities
            Dim results() As Object = Me.Invoke("getCallRecordCapabilities", New Object() {sessionId})
            Return CType(results(0),AlcCallRecordCapabilities)
        End Function
        
        Public Function BegingetCallRecordCapabilities(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getCallRecordCapabilities", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetCallRecordCapabilities(ByVal asyncResult As System.IAsyncResult) As AlcCallRecordCapabilities
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcCallRecordCapabilities)
        End Function
        
        ''' <summary>
        ''' startRecord, stopRecord, pauseRecord, continueRecord and cancelRecord all have the same
        ''' session-id-in, status-out shape. Only the operation name separates them on the wire.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("startRecord", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function startRecord(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' A returned AlcStatus is the only feedback. The resulting recording state is read
            ' separately with getRecordState.
            Dim results() As Object = Me.Invoke("startRecord", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginstartRecord(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("startRecord", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndstartRecord(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' stopRecord has the same request and reply shape as startRecord.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("stopRecord", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function stopRecord(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("stopRecord", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginstopRecord(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("stopRecord", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndstopRecord(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' pauseRecord is paired by name with continueRecord below; both send the session id alone.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("pauseRecord", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function pauseRecord(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("pauseRecord", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BeginpauseRecord(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("pauseRecord", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndpauseRecord(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' continueRecord uses the same request and reply handling as pauseRecord, with only the
        ''' operation name changed.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("continueRecord", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function continueRecord(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("continueRecord", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegincontinueRecord(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("continueRecord", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndcontinueRecord(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' cancelRecord sends the same single-parameter request as the other recording operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("cancelRecord", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function cancelRecord(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("cancelRecord", New Object() {sessionId})
            Return CType(results(0),AlcStatus)
        End Function
        
        Public Function BegincancelRecord(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("cancelRecord", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndcancelRecord(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Reads a RecordStateResult under "result". This is the query to check after the recording
        ''' operations above, since they report only a status.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("getRecordState", RequestNamespace:="http://xmlapi.lormevan.com/phone", ResponseNamespace:="http://xmlapi.lormevan.com/ph"& _ 
            "one")>  _
        Public Function getRecordState(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> RecordStateResult
            Dim results() As Object = Me.Invoke("getRecordState", New Object() {sessionId})
            Return CType(results(0),RecordStateResult)
        End Function
        
        Public Function BegingetRecordState(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getRecordState", New Object() {sessionId}, callback, asyncState)
        End Function
        
        Public Function EndgetRecordState(ByVal asyncResult As System.IAsyncResult) As RecordStateResult
            ' EndInvoke blocks until the getRecordState reply is in, then index 0 is narrowed to
            ' RecordStateResult; if that element is Nothing, the cast returns Nothing.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),RecordStateResult)
        End Function
    End Class
    
End Namespace

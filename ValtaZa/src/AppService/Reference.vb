Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace AppService
    
    ''' <summary>
    ''' SOAP RPC client proxy. Every operation has a blocking form plus a Begin/End pair. The string
    ''' passed to Invoke or BeginInvoke must equal the Visual Basic method name, because the proxy
    ''' finds the method's SOAP metadata by that name.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="XmlAppServiceSoap", [Namespace]:="http://xmlapi.lormevan.com/app"),  _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(User))>  _
    Public Class XmlAppService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Creating the proxy sends nothing over the network. The first request goes out when an
        ''' operation method runs, so Url and base-class settings such as Timeout and Credentials
        ''' can still be changed between construction and that first call.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' This is only the default endpoint; callers set Url before the first call to reach
            ' another server.
            Me.Url = "http://localhost:8080/services/XmlApp"
        End Sub
        
        ''' <summary>
        ''' The first attribute argument becomes the SOAPAction header. The request and response
        ''' wrapper elements take the method's namespace, and each parameter is written as a
        ''' SOAP-encoded part named after its Visual Basic parameter, here sessionId.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/logout", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function logout(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            ' results(0) holds the single return part. If the response carries no return element,
            ' the result is Nothing. A SOAP fault raises SoapException instead of returning.
            Dim results() As Object = Me.Invoke("logout", New Object() {sessionId})
            ' CType turns a missing return part into Nothing. A part that deserialized to some
            ' other type raises InvalidCastException here, after the request has already succeeded
            ' on the server.
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' Pass the IAsyncResult from this call to the matching End method. A SOAP fault surfaces
        ''' there rather than here.
        ''' </summary>
        Public Function Beginlogout(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' BeginInvoke returns as soon as the request is started. The callback may then run on
            ' another thread, and asyncState comes back unchanged as the AsyncState of the
            ' returned IAsyncResult.
            Return Me.BeginInvoke("logout", New Object() {sessionId}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Call this once for each IAsyncResult that Beginlogout returned. If the request has not
        ''' finished, the calling thread waits here until it does.
        ''' </summary>
        Public Function Endlogout(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            ' EndInvoke rethrows here whatever failed during the asynchronous request, whether a
            ' SoapException for a fault or a WebException for a transport error.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' The whole AppLogin object is sent as a single parameter part named invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/loginFromApp", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function loginFromApp(ByVal invoke As AppLogin) As <System.Xml.Serialization.SoapElementAttribute("loginResult")> AlcLogonResult
            ' The parameter is named invoke, so the part in the request is named invoke too.
            ' Renaming the parameter changes what the server receives.
            Dim results() As Object = Me.Invoke("loginFromApp", New Object() {invoke})
            ' The sessionId field of the result has the same name and type as the single argument
            ' that logout takes.
            Return CType(results(0),AlcLogonResult)
        End Function
        
        ''' <summary>
        ''' This follows the same Begin/End pattern as Beginlogout. The AppLogin object is
        ''' serialized when the request is built, so the caller should not change it while the call
        ''' is in flight.
        ''' </summary>
        Public Function BeginloginFromApp(ByVal invoke As AppLogin, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("loginFromApp", New Object() {invoke}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Faults from the login request are raised here, not from BeginloginFromApp.
        ''' </summary>
        Public Function EndloginFromApp(ByVal asyncResult As System.IAsyncResult) As AlcLogonResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcLogonResult)
        End Function

        ''' <summary>
        ''' Only this subscription operation takes a bare applicationId. stopSubscribeApp and
        ''' restartSubscribeApp wrap the applicationId together with a subscribeId in a request
        ''' object.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/startSubscribeApp", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function startSubscribeApp(ByVal applicationId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> StartSubscribeResult
            Dim results() As Object = Me.Invoke("startSubscribeApp", New Object() {applicationId})
            ' StartSubscribeResult.subscribeId is a Long, so it cannot be Nothing. If the response
            ' omits it, it reads as 0 rather than signalling absence, and status is the only other
            ' field that can report the outcome.
            Return CType(results(0),StartSubscribeResult)
        End Function
        
        ''' <summary>
        ''' This uses the same asynchronous pattern as the other Begin methods, with applicationId
        ''' as the only request part.
        ''' </summary>
        Public Function BeginstartSubscribeApp(ByVal applicationId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("startSubscribeApp", New Object() {applicationId}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The result has the same shape as the one the blocking startSubscribeApp returns.
        ''' </summary>
        Public Function EndstartSubscribeApp(ByVal asyncResult As System.IAsyncResult) As StartSubscribeResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),StartSubscribeResult)
        End Function

        ''' <summary>
        ''' The reply carries only an AlcStatus, so the caller gets no subscribeId back from a stop
        ''' request.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/stopSubscribeApp", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function stopSubscribeApp(ByVal invoke As StopSubscribeInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("stopSubscribeApp", New Object() {invoke})
            Return CType(results(0),AlcStatus)
        End Function
        
        ''' <summary>
        ''' The StopSubscribeInvoke object is sent as one part named invoke, like the request of the
        ''' blocking form.
        ''' </summary>
        Public Function BeginstopSubscribeApp(ByVal invoke As StopSubscribeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("stopSubscribeApp", New Object() {invoke}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The result is cast to AlcStatus; a missing part gives Nothing.
        ''' </summary>
        Public Function EndstopSubscribeApp(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),AlcStatus)
        End Function

        ''' <summary>
        ''' This returns StartSubscribeResult, the same type as startSubscribeApp, so code that
        ''' reads the subscribeId and status of a new subscription can also read them after a
        ''' restart.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/restartSubscribeApp", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function restartSubscribeApp(ByVal invoke As RestartSubscribeAppInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> StartSubscribeResult
            Dim results() As Object = Me.Invoke("restartSubscribeApp", New Object() {invoke})
            Return CType(results(0),StartSubscribeResult)
        End Function
        
        ''' <summary>
        ''' This is the asynchronous form of restartSubscribeApp, with the same single invoke part.
        ''' </summary>
        Public Function BeginrestartSubscribeApp(ByVal invoke As RestartSubscribeAppInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("restartSubscribeApp", New Object() {invoke}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Faults raised by the restart request come out of this call.
        ''' </summary>
        Public Function EndrestartSubscribeApp(ByVal asyncResult As System.IAsyncResult) As StartSubscribeResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),StartSubscribeResult)
        End Function

        ''' <summary>
        ''' This operation and getUsersApp send the same SOAPAction value, so the server can only
        ''' tell them apart by the RPC element name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function countSubscribersNumber(ByVal applicationId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> SubscribersNumberResult
            ' The request wrapper element is named countSubscribersNumber after the string passed
            ' here. Passing another method's name would send the wrong element and read the wrong
            ' metadata.
            Dim results() As Object = Me.Invoke("countSubscribersNumber", New Object() {applicationId})
            Return CType(results(0),SubscribersNumberResult)
        End Function
        
        ''' <summary>
        ''' This is the asynchronous form of the count request. It sends the same shared SOAPAction
        ''' value as the blocking form.
        ''' </summary>
        Public Function BegincountSubscribersNumber(ByVal applicationId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("countSubscribersNumber", New Object() {applicationId}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The result is cast to SubscribersNumberResult.
        ''' </summary>
        Public Function EndcountSubscribersNumber(ByVal asyncResult As System.IAsyncResult) As SubscribersNumberResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),SubscribersNumberResult)
        End Function

        ''' <summary>
        ''' The request has the same input as countSubscribersNumber. The result adds a users array
        ''' to the status and total fields.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateCommand", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function getUsersApp(ByVal applicationId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> GetUsersAppResult
            ' Here the RPC element name getUsersApp is the only thing that separates this request
            ' from the count request.
            Dim results() As Object = Me.Invoke("getUsersApp", New Object() {applicationId})
            Return CType(results(0),GetUsersAppResult)
        End Function
        
        ''' <summary>
        ''' This asynchronous form also sends the shared SOAPAction value.
        ''' </summary>
        Public Function BegingetUsersApp(ByVal applicationId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getUsersApp", New Object() {applicationId}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The users field of the result may be Nothing, as noted on GetUsersAppResult.
        ''' </summary>
        Public Function EndgetUsersApp(ByVal asyncResult As System.IAsyncResult) As GetUsersAppResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),GetUsersAppResult)
        End Function
        
        ''' <summary>
        ''' e_newSession and e_sessionTimeout both return StopEvent. Their results differ only in
        ''' the response element name given on the return value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/e_newSession", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function e_newSession() As <System.Xml.Serialization.SoapElementAttribute("e_newSession")> StopEvent
            ' New Object(-1) {} is a zero-length array: these event operations send no parameters.
            Dim results() As Object = Me.Invoke("e_newSession", New Object(-1) {})
            ' If the response has no e_newSession element, this returns Nothing rather than a
            ' StopEvent with an empty sessionId.
            Return CType(results(0),StopEvent)
        End Function
        
        ''' <summary>
        ''' With no parameters, only the callback and state are passed through to BeginInvoke.
        ''' </summary>
        Public Function Begine_newSession(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_newSession", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The result is cast to StopEvent, the same type e_sessionTimeout returns.
        ''' </summary>
        Public Function Ende_newSession(ByVal asyncResult As System.IAsyncResult) As StopEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),StopEvent)
        End Function
        
        ''' <summary>
        ''' This sends an empty parameter array like e_newSession, and its reply is read into the
        ''' same StopEvent type.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/e_sessionTimeout", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function e_sessionTimeout() As <System.Xml.Serialization.SoapElementAttribute("e_sessionTimeout")> StopEvent
            Dim results() As Object = Me.Invoke("e_sessionTimeout", New Object(-1) {})
            Return CType(results(0),StopEvent)
        End Function
        
        ''' <summary>
        ''' This is the asynchronous form of e_sessionTimeout.
        ''' </summary>
        Public Function Begine_sessionTimeout(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_sessionTimeout", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Faults from the timeout request are rethrown here.
        ''' </summary>
        Public Function Ende_sessionTimeout(ByVal asyncResult As System.IAsyncResult) As StopEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),StopEvent)
        End Function
        
        ''' <summary>
        ''' ValidityEvent has the same single sessionId field as StopEvent. Because its SOAP type
        ''' name differs, the two classes cannot stand in for each other when a response is
        ''' deserialized.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("http://xmlapi.lormevan.com/app/e_sessionValidity", RequestNamespace:="http://xmlapi.lormevan.com/app", ResponseNamespace:="http://xmlapi.lormevan.com/app")>  _
        Public Function e_sessionValidity() As <System.Xml.Serialization.SoapElementAttribute("e_sessionValidity")> ValidityEvent
            Dim results() As Object = Me.Invoke("e_sessionValidity", New Object(-1) {})
            Return CType(results(0),ValidityEvent)
        End Function
        
        ''' <summary>
        ''' This is the asynchronous form of e_sessionValidity.
        ''' </summary>
        Public Function Begine_sessionValidity(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_sessionValidity", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' The result is cast to ValidityEvent.
        ''' </summary>
        Public Function Ende_sessionValidity(ByVal asyncResult As System.IAsyncResult) As ValidityEvent
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),ValidityEvent)
        End Function
    End Class
    
    ''' <summary>
    ''' The names given in SoapType and SoapElement are what goes on the wire. Visual Basic members
    ''' can be renamed, but changing these strings breaks the exchange with the server.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcStatus", "xmlapi.lormevan.com/app/types")>  _
    Public Class AlcStatus
        
        ''' <summary>
        ''' An Integer cannot be Nothing, so a response without a code element leaves this at 0. A
        ''' zero code therefore does not by itself show the element was present.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("code")>  _
        Public code As Integer
        
        ''' <summary>
        ''' This stays Nothing when the response has no label element.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("label")>  _
        Public label As String
    End Class
    
    ''' <summary>
    ''' ValidityEvent is the response type of e_sessionValidity.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("ValidityEvent", "xmlapi.lormevan.com/app/types")>  _
    Public Class ValidityEvent
        
        <System.Xml.Serialization.SoapElementAttribute("sessionId")>  _
        Public sessionId As String
    End Class
    
    ''' <summary>
    ''' StopEvent is the response type of both e_newSession and e_sessionTimeout.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("StopEvent", "xmlapi.lormevan.com/app/types")>  _
    Public Class StopEvent
        
        <System.Xml.Serialization.SoapElementAttribute("sessionId")>  _
        Public sessionId As String
    End Class
    
    ''' <summary>
    ''' The proxy class names this type in SoapIncludeAttribute, so its SOAP type mapping is
    ''' registered with the proxy. On the wire it appears only as an element of
    ''' GetUsersAppResult.users.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("User", "xmlapi.lormevan.com/app/types")>  _
    Public Class User
        
        <System.Xml.Serialization.SoapElementAttribute("name")>  _
        Public name As String
        
        <System.Xml.Serialization.SoapElementAttribute("firstName")>  _
        Public firstName As String
        
        <System.Xml.Serialization.SoapElementAttribute("loginName")>  _
        Public loginName As String
        
        ''' <summary>
        ''' This is kept as a String, so any formatting the server puts in the number is preserved
        ''' as sent.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("mainNumber")>  _
        Public mainNumber As String
    End Class

    ''' <summary>
    ''' The total and users fields are read independently, and nothing in this class ties total to
    ''' users.Length.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("GetUsersAppResult", "xmlapi.lormevan.com/app/types")>
    Public Class GetUsersAppResult

        <System.Xml.Serialization.SoapElementAttribute("status")>
        Public status As AlcStatus

        ''' <summary>
        ''' This defaults to 0 when the response has no total element.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("total")>
        Public total As Integer

        ''' <summary>
        ''' If the response has no users element, this stays Nothing rather than becoming an empty
        ''' array, so check it before reading Length.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("users")>
        Public users() As User

    End Class

    ''' <summary>
    ''' SubscribersNumberResult has the status and total fields of GetUsersAppResult without the
    ''' users array.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("SubscribersNumberResult", "xmlapi.lormevan.com/app/types")>
    Public Class SubscribersNumberResult

        <System.Xml.Serialization.SoapElementAttribute("status")>
        Public status As AlcStatus

        ''' <summary>
        ''' As in the other result types, an absent total reads as 0.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("total")>
        Public total As Integer

    End Class

    ''' <summary>
    ''' RestartSubscribeAppInvoke is the single invoke part sent by restartSubscribeApp and
    ''' BeginrestartSubscribeApp.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("RestartSubscribeAppInvoke", "xmlapi.lormevan.com/app/types")>
    Public Class RestartSubscribeAppInvoke

        <System.Xml.Serialization.SoapElementAttribute("applicationId")>
        Public applicationId As String

        ''' <summary>
        ''' Unlike StopSubscribeInvoke, this type carries the id as a String. A Long from
        ''' StartSubscribeResult.subscribeId must be converted before it is sent here.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("subscribeId")>
        Public subscribeId As String

    End Class

    ''' <summary>
    ''' StopSubscribeInvoke is the single invoke part sent by stopSubscribeApp and
    ''' BeginstopSubscribeApp.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("StopSubscribeInvoke", "xmlapi.lormevan.com/app/types")>
    Public Class StopSubscribeInvoke

        <System.Xml.Serialization.SoapElementAttribute("applicationId")>
        Public applicationId As String

        ''' <summary>
        ''' Same Long type as StartSubscribeResult.subscribeId, so that value can be passed through
        ''' unchanged.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("subscribeId")>
        Public subscribeId As Long

    End Class

    ''' <summary>
    ''' StartSubscribeResult is returned by both startSubscribeApp and restartSubscribeApp.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("StartSubscribeResult", "xmlapi.lormevan.com/app/types")>
    Public Class StartSubscribeResult

        <System.Xml.Serialization.SoapElementAttribute("status")>
        Public status As AlcStatus

        ''' <summary>
        ''' A Long holds 64 bits. Converting it to Integer elsewhere overflows once the value passes
        ''' Integer.MaxValue, 2147483647.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("subscribeId")>
        Public subscribeId As Long

    End Class

    ''' <summary>
    ''' AlcLogonResult is returned by loginFromApp. Every String field stays Nothing when the server
    ''' leaves that element out.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcLogonResult", "xmlapi.lormevan.com/app/types")>
    Public Class AlcLogonResult

        <System.Xml.Serialization.SoapElementAttribute("status")>
        Public status As AlcStatus

        ''' <summary>
        ''' This has the same name and type as the sessionId argument of logout.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("sessionId")>
        Public sessionId As String

        <System.Xml.Serialization.SoapElementAttribute("userName")>
        Public userName As String

        <System.Xml.Serialization.SoapElementAttribute("name")>
        Public name As String

        <System.Xml.Serialization.SoapElementAttribute("firstName")>
        Public firstName As String

        ''' <summary>
        ''' This has the same element name as AppLogin.lineNumber in the login request.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("lineNumber")>
        Public lineNumber As String

        ''' <summary>
        ''' This stays Nothing if the server sends no newAddress element.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("newAddress")>
        Public newAddress As String

        ''' <summary>
        ''' The port is returned as a Long, and newAddress as a separate string.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("newPort")>
        Public newPort As Long
    End Class

    ''' <summary>
    ''' AppLogin is sent whole as the invoke part of loginFromApp, so its fields must be set before
    ''' the call.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AppLogin", "xmlapi.lormevan.com/app/types")> _
    Public Class AppLogin
        ''' <summary>
        ''' This is a String, the same type as the bare applicationId argument that
        ''' startSubscribeApp and the count and user operations take.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("applicationId")> _
        Public applicationId As String

        ''' <summary>
        ''' A Nothing value here is sent as a nil element or left out by the serializer. It is not
        ''' sent as an empty string.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("lineNumber")> _
        Public lineNumber As String

        ''' <summary>
        ''' The wire name starts with a capital letter, unlike the other fields, and must stay
        ''' exactly as written.
        ''' </summary>
        <System.Xml.Serialization.SoapElementAttribute("CompetingSession")> _
        Public CompetingSession As Boolean
    End Class

End Namespace

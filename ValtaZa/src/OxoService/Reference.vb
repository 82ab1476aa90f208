' Client-side SOAP proxy for a remote web service, built on .NET's SoapHttpClientProtocol with
' RPC-style SOAP encoding. Each remote operation appears as three members. The blocking call packs
' its arguments into an object array, passes them to Invoke with the operation name and casts
' element 0 of the reply. A Begin/End pair does the same work through BeginInvoke and EndInvoke.
' The classes after the proxy are plain public-field bags that the SOAP serializer maps to and
' from encoded XML by their SoapType names, so their field names and types form the wire contract.
' Most requests carry a session string, the "FromApp" variants carry an application string
' instead, and every class whose name ends in Result holds an AlcStatus in a status field.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace OxoService

    ''' <summary>
    ''' The binding attribute ties every SOAP method below to one named binding and namespace. The
    ''' two SoapInclude entries register ShortOXOUser and RejectedLine with the serializer, because
    ''' no method signature names them and the encoded reader could not otherwise map elements of
    ''' those types. DebuggerStepThrough makes the debugger step over these members, so breakpoints
    ''' belong in the callers.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="XmlOxoServiceSoap", [Namespace]:="http://xmlapi.lormevan.com/oxo"), _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(ShortOXOUser)), _
     System.Xml.Serialization.SoapIncludeAttribute(GetType(RejectedLine)), _
     System.ComponentModel.DesignerCategoryAttribute("code"), _
     System.Diagnostics.DebuggerStepThroughAttribute()> _
    Public Class XmlOxoService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Timeout, credentials, proxy and cookie settings keep SoapHttpClientProtocol's defaults;
        ''' only the endpoint is set here.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            ' This is a fixed default endpoint. Each Invoke posts to whatever Url holds at that
            ' moment, so assign Url on the instance before the first call to reach another host.
            Me.Url = "http://localhost:8080/services/XmlOxo"
        End Sub

        ''' <summary>
        ''' The first attribute argument is sent as the SOAPAction header, and several methods here
        ''' share the same value. The RPC request element takes the method name and sits in the
        ''' request namespace. The attribute on the return type names the response part "result".
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getOXOGlobalProperties(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> OXOGlobalPropertiesResult
            ' Invoke looks up this method's SOAP metadata by the string name, so the string must
            ' equal the Visual Basic method name exactly. Renaming one without the other makes the
            ' call fail at run time, not at compile time. The array lists the parameters in
            ' declaration order.
            Dim results() As Object = Me.Invoke("getOXOGlobalProperties", New Object() {sessionId})
            ' Element 0 of the reply array holds the return value. A reply of another type throws
            ' InvalidCastException here, while a Nothing element casts to Nothing without an
            ' error, so callers should test the result before reading status.
            Return CType(results(0), OXOGlobalPropertiesResult)
        End Function

        ''' <summary>
        ''' Starts the same request without blocking. The callback, if given, runs when the call
        ''' completes, and asyncState comes back through the returned IAsyncResult's AsyncState.
        ''' </summary>
        Public Function BegingetOXOGlobalProperties(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOXOGlobalProperties", New Object() {sessionId}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Pass only the IAsyncResult returned by BegingetOXOGlobalProperties. EndInvoke blocks
        ''' until the reply arrives and rethrows any SOAP fault or transport error from the call, so
        ''' skipping it hides failures.
        ''' </summary>
        Public Function EndgetOXOGlobalProperties(ByVal asyncResult As System.IAsyncResult) As OXOGlobalPropertiesResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), OXOGlobalPropertiesResult)
        End Function

        ''' <summary>
        ''' The whole OXOGlobalPropertiesInvoke, session and properties together, travels as one
        ''' parameter. The reply part is named "status" and is cast to AlcStatus.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function setOXOGlobalProperties(ByVal invoke As OXOGlobalPropertiesInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AlcStatus
            Dim results() As Object = Me.Invoke("setOXOGlobalProperties", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginsetOXOGlobalProperties(ByVal invoke As OXOGlobalPropertiesInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setOXOGlobalProperties", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndsetOXOGlobalProperties(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' Takes no session string. The caller's Date is the only parameter, and the reply pairs a
        ''' status with the remote time.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getOXOTime(ByVal remoteTime As Date) As <System.Xml.Serialization.SoapElementAttribute("result")> OXOTimeResult
            ' A Date is a value type, so it is boxed into the array. An unassigned Date is sent as
            ' its default value rather than left out.
            Dim results() As Object = Me.Invoke("getOXOTime", New Object() {remoteTime})
            Return CType(results(0), OXOTimeResult)
        End Function

        Public Function BegingetOXOTime(ByVal remoteTime As Date, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOXOTime", New Object() {remoteTime}, callback, asyncState)
        End Function

        Public Function EndgetOXOTime(ByVal asyncResult As System.IAsyncResult) As OXOTimeResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), OXOTimeResult)
        End Function

        ''' <summary>
        ''' The reply is an AlcStatus, as for setOXOGlobalProperties, but its part is named "result"
        ''' here and "status" there. Keep each name as it stands when editing either method.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function setOXOTime(ByVal invoke As setOXOTimeInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcStatus
            Dim results() As Object = Me.Invoke("setOXOTime", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginsetOXOTime(ByVal invoke As setOXOTimeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setOXOTime", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndsetOXOTime(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' The user is chosen by the loginName inside the invoke object, and no separate login
        ''' parameter exists.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getOXOUserProfile(ByVal invoke As getOXOuserProfileInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> OXOuserProfileResult
            Dim results() As Object = Me.Invoke("getOXOUserProfile", New Object() {invoke})
            Return CType(results(0), OXOuserProfileResult)
        End Function

        Public Function BegingetOXOUserProfile(ByVal invoke As getOXOuserProfileInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOXOUserProfile", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndgetOXOUserProfile(ByVal asyncResult As System.IAsyncResult) As OXOuserProfileResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), OXOuserProfileResult)
        End Function

        ''' <summary>
        ''' AdminStatus declares no fields, so the returned object gives the caller nothing to
        ''' inspect. Faults reach the caller as exceptions thrown by Invoke.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function setOXOUserProfile(ByVal invoke As setOXOUserProfileInvoke) As <System.Xml.Serialization.SoapElementAttribute("status")> AdminStatus
            Dim results() As Object = Me.Invoke("setOXOUserProfile", New Object() {invoke})
            Return CType(results(0), AdminStatus)
        End Function

        Public Function BeginsetOXOUserProfile(ByVal invoke As setOXOUserProfileInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setOXOUserProfile", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndsetOXOUserProfile(ByVal asyncResult As System.IAsyncResult) As AdminStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AdminStatus)
        End Function

        ''' <summary>
        ''' Takes only the session string and returns an AlcGetLicenseResult whose single field is
        ''' status.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("GetLicense", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function GetLicense(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcGetLicenseResult
            Dim results() As Object = Me.Invoke("GetLicense", New Object() {sessionId})
            Return CType(results(0), AlcGetLicenseResult)
        End Function

        Public Function BeginGetLicense(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetLicense", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function EndGetLicense(ByVal asyncResult As System.IAsyncResult) As AlcGetLicenseResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcGetLicenseResult)
        End Function

        ''' <summary>
        ''' Releases by session string alone and answers with a bare AlcStatus, not a wrapper class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("FreeLicense", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function FreeLicense(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcStatus
            Dim results() As Object = Me.Invoke("FreeLicense", New Object() {sessionId})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginFreeLicense(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("FreeLicense", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function EndFreeLicense(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' Three parameters travel in order: the session string, licType and licId. Both numbers
        ''' are UShort, so only values from 0 to 65535 can be passed.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("FreeLicense", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function GetLicenseInfo(ByVal sessionId As String, ByVal licType As UShort, ByVal licId As UShort) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcLicenseAppInfo
            ' With licType 2 and licId 15 the array is {sessionId, 2, 15}. The array order sets
            ' the order of the parameter elements in the request, so swapping the arguments swaps
            ' them on the wire as well.
            Dim results() As Object = Me.Invoke("GetLicenseInfo", New Object() {sessionId, licType, licId})
            Return CType(results(0), AlcLicenseAppInfo)
        End Function

        Public Function BeginGetLicenseInfo(ByVal sessionId As String, ByVal licType As UShort, ByVal licId As UShort, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("GetLicenseInfo", New Object() {sessionId, licType, licId}, callback, asyncState)
        End Function

        Public Function EndGetLicenseInfo(ByVal asyncResult As System.IAsyncResult) As AlcLicenseAppInfo
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcLicenseAppInfo)
        End Function

        ''' <summary>
        ''' The reply is a plain String with no AlcStatus beside it. CType of a Nothing element
        ''' returns Nothing, which callers must allow for.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getAPIVersion(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> String
            Dim results() As Object = Me.Invoke("getAPIVersion", New Object() {sessionId})
            Return CType(results(0), String)
        End Function

        Public Function BegingetAPIVersion(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getAPIVersion", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function EndgetAPIVersion(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' The result type declares only status. getNetworkGlobalPropertiesFromApp returns the same
        ''' type when given an application string instead of a session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getNetworkGlobalProperties(ByVal sessionId As String) As <System.Xml.Serialization.SoapElementAttribute("result")> GetNetworkGlobalPropertiesResult
            Dim results() As Object = Me.Invoke("getNetworkGlobalProperties", New Object() {sessionId})
            Return CType(results(0), GetNetworkGlobalPropertiesResult)
        End Function

        Public Function BegingetNetworkGlobalProperties(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getNetworkGlobalProperties", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function EndgetNetworkGlobalProperties(ByVal asyncResult As System.IAsyncResult) As GetNetworkGlobalPropertiesResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), GetNetworkGlobalPropertiesResult)
        End Function

        ''' <summary>
        ''' SetNetworkGlobalPropertiesInvoke declares only sessionId, so that string is all the
        ''' request carries.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function setNetworkGlobalProperties(ByVal invoke As SetNetworkGlobalPropertiesInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> SetNetworkGlobalPropertiesResult
            Dim results() As Object = Me.Invoke("setNetworkGlobalProperties", New Object() {invoke})
            Return CType(results(0), SetNetworkGlobalPropertiesResult)
        End Function

        Public Function BeginsetNetworkGlobalProperties(ByVal invoke As SetNetworkGlobalPropertiesInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setNetworkGlobalProperties", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndsetNetworkGlobalProperties(ByVal asyncResult As System.IAsyncResult) As SetNetworkGlobalPropertiesResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), SetNetworkGlobalPropertiesResult)
        End Function

        ''' <summary>
        ''' AddNodeInvoke holds only sessionId and AddResult only status, so the reply reports a
        ''' code and label and no other value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function addNode(ByVal invoke As AddNodeInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> AddResult
            Dim results() As Object = Me.Invoke("addNode", New Object() {invoke})
            Return CType(results(0), AddResult)
        End Function

        Public Function BeginaddNode(ByVal invoke As AddNodeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("addNode", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndaddNode(ByVal asyncResult As System.IAsyncResult) As AddResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AddResult)
        End Function

        ''' <summary>
        ''' Same single-session request shape as addNode, but the reply is cast straight to
        ''' AlcStatus rather than to a wrapper.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function setNode(ByVal invoke As SetNodeInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcStatus
            Dim results() As Object = Me.Invoke("setNode", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginsetNode(ByVal invoke As SetNodeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setNode", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndsetNode(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' Like setNode, it takes a one-field invoke object holding only sessionId and returns a
        ''' bare AlcStatus.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function deleteNode(ByVal invoke As DeleteNodeInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcStatus
            Dim results() As Object = Me.Invoke("deleteNode", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BegindeleteNode(ByVal invoke As DeleteNodeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("deleteNode", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EnddeleteNode(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' The state comes back inside GetOXOUserStateResult. Its oxoUserState field is a reference
        ''' and can be Nothing, so test it before reading nested fields.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getOXOUserState(ByVal invoke As GetOXOUserStateInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> GetOXOUserStateResult
            Dim results() As Object = Me.Invoke("getOXOUserState", New Object() {invoke})
            Return CType(results(0), GetOXOUserStateResult)
        End Function

        Public Function BegingetOXOUserState(ByVal invoke As GetOXOUserStateInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOXOUserState", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndgetOXOUserState(ByVal asyncResult As System.IAsyncResult) As GetOXOUserStateResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), GetOXOUserStateResult)
        End Function

        ''' <summary>
        ''' The state object is serialized whole. Value-type fields the caller never set go out as 0
        ''' or False, so start from an OXOUserState read back by getOXOUserState to keep those
        ''' fields at their read values.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function setOXOUserState(ByVal invoke As SetOXOUserStateInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> AlcStatus
            Dim results() As Object = Me.Invoke("setOXOUserState", New Object() {invoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function BeginsetOXOUserState(ByVal invoke As SetOXOUserStateInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("setOXOUserState", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function EndsetOXOUserState(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' The FromApp variants take an application string where the others take a session string.
        ''' Here it is the single parameter, named app.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getNetworkGlobalPropertiesFromApp(ByVal app As String) As <System.Xml.Serialization.SoapElementAttribute("result")> GetNetworkGlobalPropertiesResult
            Dim results() As Object = Me.Invoke("getNetworkGlobalPropertiesFromApp", New Object() {app})
            Return CType(results(0), GetNetworkGlobalPropertiesResult)
        End Function

        Public Function BegingetNetworkGlobalPropertiesFromApp(ByVal app As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getNetworkGlobalPropertiesFromApp", New Object() {app}, callback, asyncState)
        End Function

        Public Function EndgetNetworkGlobalPropertiesFromApp(ByVal asyncResult As System.IAsyncResult) As GetNetworkGlobalPropertiesResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), GetNetworkGlobalPropertiesResult)
        End Function

        ''' <summary>
        ''' Returns the same OXOGlobalPropertiesResult as getOXOGlobalProperties, keyed by the
        ''' application string instead of a session.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getOXOGlobalPropertiesFromApp(ByVal app As String) As <System.Xml.Serialization.SoapElementAttribute("result")> OXOGlobalPropertiesResult
            Dim results() As Object = Me.Invoke("getOXOGlobalPropertiesFromApp", New Object() {app})
            Return CType(results(0), OXOGlobalPropertiesResult)
        End Function

        Public Function BegingetOXOGlobalPropertiesFromApp(ByVal app As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOXOGlobalPropertiesFromApp", New Object() {app}, callback, asyncState)
        End Function

        Public Function EndgetOXOGlobalPropertiesFromApp(ByVal asyncResult As System.IAsyncResult) As OXOGlobalPropertiesResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), OXOGlobalPropertiesResult)
        End Function

        ''' <summary>
        ''' Like getAPIVersion, the reply is a bare String with no status beside it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getAPIVersionFromApp(ByVal app As String) As <System.Xml.Serialization.SoapElementAttribute("result")> String
            Dim results() As Object = Me.Invoke("getAPIVersionFromApp", New Object() {app})
            Return CType(results(0), String)
        End Function

        Public Function BegingetAPIVersionFromApp(ByVal app As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getAPIVersionFromApp", New Object() {app}, callback, asyncState)
        End Function

        Public Function EndgetAPIVersionFromApp(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' OXOUserFromAppInvoke pairs the application string with a loginName. The reply has the
        ''' same type as getOXOUserProfile's, so both paths can share reading code.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getOXOUserProfileFromApp(ByVal app As OXOUserFromAppInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> OXOuserProfileResult
            Dim results() As Object = Me.Invoke("getOXOUserProfileFromApp", New Object() {app})
            Return CType(results(0), OXOuserProfileResult)
        End Function

        Public Function BegingetOXOUserProfileFromApp(ByVal app As OXOUserFromAppInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOXOUserProfileFromApp", New Object() {app}, callback, asyncState)
        End Function

        Public Function EndgetOXOUserProfileFromApp(ByVal asyncResult As System.IAsyncResult) As OXOuserProfileResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), OXOuserProfileResult)
        End Function

        ''' <summary>
        ''' Reads a user's state by application string and loginName, and returns the same result
        ''' type as getOXOUserState.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Function getOXOUserStateFromApp(ByVal app As OXOUserFromAppInvoke) As <System.Xml.Serialization.SoapElementAttribute("result")> GetOXOUserStateResult
            Dim results() As Object = Me.Invoke("getOXOUserStateFromApp", New Object() {app})
            Return CType(results(0), GetOXOUserStateResult)
        End Function

        Public Function BegingetOXOUserStateFromApp(ByVal app As OXOUserFromAppInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("getOXOUserStateFromApp", New Object() {app}, callback, asyncState)
        End Function

        Public Function EndgetOXOUserStateFromApp(ByVal asyncResult As System.IAsyncResult) As GetOXOUserStateResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), GetOXOUserStateResult)
        End Function

        ''' <summary>
        ''' As a Sub it ignores Invoke's reply array, so nothing the server returns reaches the
        ''' caller, though a fault still throws. It is the only member here whose signature names
        ''' the dummy class.
        ''' </summary>
        <System.Web.Services.Protocols.SoapRpcMethodAttribute("privateOxo", RequestNamespace:="http://xmlapi.lormevan.com/oxo", ResponseNamespace:="http://xmlapi.lormevan.com/oxo")> _
        Public Sub dummyOperation(ByVal result As dummy)
            Me.Invoke("dummyOperation", New Object() {result})
        End Sub

        Public Function BegindummyOperation(ByVal result As dummy, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("dummyOperation", New Object() {result}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Still call this after BegindummyOperation, because EndInvoke is where a fault from the
        ''' call is rethrown.
        ''' </summary>
        Public Sub EnddummyOperation(ByVal asyncResult As System.IAsyncResult)
            Me.EndInvoke(asyncResult)
        End Sub

    End Class

    ''' <summary>
    ''' Returned by both getOXOGlobalProperties and getOXOGlobalPropertiesFromApp. The serializer
    ''' maps encoded elements to this class by the SoapType name and namespace, so both must stay as
    ''' they are.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOGlobalPropertiesResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOGlobalPropertiesResult

        Public status As AlcStatus

        Public oxoGlobalProperties As OXOGlobalProperties
    End Class

    ''' <summary>
    ''' Returned bare by several setters and by FreeLicense, and nested as status in every result
    ''' class. code and label pass straight through from the reply, and nothing in this file
    ''' interprets them.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcStatus", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AlcStatus

        Public code As Integer

        Public label As String
    End Class

    ''' <summary>
    ''' Serialized only as the argument of dummyOperation and BegindummyOperation.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("dummy", "xmlapi.lormevan.com/oxo/types")> _
    Public Class dummy

        Public dummy1 As SiteTypeFlags

        Public dummy2 As TopologyType
    End Class

    ''' <summary>
    ''' Used by getOXOUserProfileFromApp and getOXOUserStateFromApp. It replaces the session string
    ''' of the other user requests with app and keeps loginName to pick the user.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOUserFromAppInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOUserFromAppInvoke

        Public app As String

        Public loginName As String
    End Class

    ''' <summary>
    ''' sessionId and loginName choose the target user, and oxoUserState is sent whole, nested
    ''' objects included.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("SetOXOUserStateInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class SetOXOUserStateInvoke

        Public sessionId As String

        Public loginName As String

        Public oxoUserState As OXOUserState
    End Class

    ''' <summary>
    ''' Shared by getOXOUserState, getOXOUserStateFromApp and setOXOUserState, so a value read back
    ''' can be changed and sent again. The Long fields always hold a number, so 0 cannot be told
    ''' apart from a value never set.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOUserState", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOUserState

        Public name As String

        Public name2 As String

        Public firstName As String

        Public firstName2 As String

        Public loginName As String

        Public mainNumber As String

        ''' <summary>
        ''' The Long fields from here through barring carry numbers that this file gives no meaning
        ''' to. Pass them back as read unless their meaning is known.
        ''' </summary>
        Public pwdStatus As Long

        Public pimphony_state As Long

        Public pimphony_runningProfil As Long

        Public onlineUpdate_toBeUpdated As Long

        Public pimphony_installedVersion As String

        Public pimphony_currentVersion As String

        Public setLanguage As String

        Public barring As Long

        ''' <summary>
        ''' A nested reference field that is Nothing until assigned. Reading staticState.locked on a
        ''' fresh OXOUserState throws NullReferenceException, so create the AlcStaticState first.
        ''' </summary>
        Public staticState As AlcStaticState

        ''' <summary>
        ''' Like staticState, this starts as Nothing and must be assigned before homeNumber or
        ''' nomadicMode can be set.
        ''' </summary>
        Public nomadicState As NomadicState

        Public extension1 As String

        Public extension2 As String

        Public extension3 As String
    End Class

    ''' <summary>
    ''' Its three Boolean flags default to False, so a newly built AlcStaticState sends every flag
    ''' as off unless each one is set.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcStaticState", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AlcStaticState

        Public campOnActivated As Boolean

        Public doNotDisturbActivated As Boolean

        ''' <summary>
        ''' A nested object that is Nothing until assigned, like the other reference fields here.
        ''' </summary>
        Public forwardState As AlcForwardState

        Public locked As Boolean

        Public overflowType As AlcOverflowType

        Public associate As String
    End Class

    ''' <summary>
    ''' Holds the forward target both as targetNumber and as a name pair. duration is an Integer and
    ''' goes out as 0 when never set.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcForwardState", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AlcForwardState

        Public type As AlcForwardType

        Public targetNumber As String

        Public duration As Integer

        Public firstName As String

        Public name As String

        Public targetType As AlcForwardTargetType
    End Class

    ''' <summary>
    ''' homeNumber is a String, so a value such as "0123" keeps its leading zero, which an Integer
    ''' field would drop as 123.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("NomadicState", "xmlapi.lormevan.com/oxo/types")> _
    Public Class NomadicState

        Public nomadicMode As NomadicMode

        Public homeNumber As String
    End Class

    ''' <summary>
    ''' The system's global properties. No field of it is read by the library.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOGlobalProperties", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOGlobalProperties

        ''' <summary>
        ''' The system's name, as its administrator set it.
        ''' </summary>
        Public systemName As String
    End Class

    ''' <summary>
    ''' Sent by setOXOGlobalProperties. It wraps the same OXOGlobalProperties type the getters
    ''' return, so a value read back can be changed and sent again.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOGlobalPropertiesInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOGlobalPropertiesInvoke

        Public sessionId As String

        Public oxoGlobalProperties As OXOGlobalProperties
    End Class

    ''' <summary>
    ''' Returned by getOXOTime. time is a value type and is never Nothing, so judge it by status
    ''' rather than by its presence.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOTimeResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOTimeResult

        Public status As AlcStatus

        Public time As Date
    End Class

    ''' <summary>
    ''' getOXOTime takes a bare Date, but setting the time also sends a session string alongside the
    ''' Date.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("setOXOTimeInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class setOXOTimeInvoke

        Public sessionId As String

        Public time As Date
    End Class

    ''' <summary>
    ''' The profile of the user loginName, read within sessionId.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("getOXOuserProfileInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class getOXOuserProfileInvoke

        Public sessionId As String

        Public loginName As String
    End Class

    ''' <summary>
    ''' Returned by both getOXOUserProfile and getOXOUserProfileFromApp.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOuserProfileResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOuserProfileResult

        Public status As AlcStatus

        ''' <summary>
        ''' Nothing when the response has no profile, so check status first.
        ''' </summary>
        Public oxoUserProfile As OXOuserProfile
    End Class

    ''' <summary>
    ''' Serves both as the payload read back and as the payload sent inside setOXOUserProfileInvoke.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("OXOuserProfile", "xmlapi.lormevan.com/oxo/types")> _
    Public Class OXOuserProfile

        ''' <summary>
        ''' The user's voice-mail number. It can be empty while the voice-mail system is not ready.
        ''' </summary>
        Public vmailNumber As String
    End Class

    ''' <summary>
    ''' Built from the same sessionId and loginName pair as getOXOuserProfileInvoke, plus the
    ''' profile to store.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("setOXOUserProfileInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class setOXOUserProfileInvoke

        Public sessionId As String

        Public loginName As String

        Public oxoUserProfile As OXOuserProfile
    End Class

    ''' <summary>
    ''' Returned by setOXOUserProfile only. A type of its own, not AlcStatus; no field of it is
    ''' read by the library.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AdminStatus", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AdminStatus
    End Class

    ''' <summary>
    ''' Holds only status, so GetLicense reports its outcome through code and label alone.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcGetLicenseResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AlcGetLicenseResult

        Public status As AlcStatus
    End Class

    ''' <summary>
    ''' Declares only status, so GetLicenseInfo hands back a code and label and nothing else.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AlcLicenseAppInfo", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AlcLicenseAppInfo

        Public status As AlcStatus
    End Class

    ''' <summary>
    ''' Shared by getNetworkGlobalProperties and getNetworkGlobalPropertiesFromApp, with status as
    ''' its only field.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("GetNetworkGlobalPropertiesResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class GetNetworkGlobalPropertiesResult

        Public status As AlcStatus
    End Class

    ''' <summary>
    ''' Its one field is the session string. AddNodeInvoke, SetNodeInvoke and DeleteNodeInvoke share
    ''' this one-field shape.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("SetNetworkGlobalPropertiesInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class SetNetworkGlobalPropertiesInvoke

        Public sessionId As String
    End Class

    ''' <summary>
    ''' Returned by setNetworkGlobalProperties, with status as its only field.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("SetNetworkGlobalPropertiesResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class SetNetworkGlobalPropertiesResult

        Public status As AlcStatus
    End Class

    ''' <summary>
    ''' The session string is the only value addNode sends.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("AddNodeInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AddNodeInvoke

        Public sessionId As String
    End Class

    <System.Xml.Serialization.SoapTypeAttribute("AddResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class AddResult

        Public status As AlcStatus
    End Class

    ''' <summary>
    ''' The session string is the only value setNode sends.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("SetNodeInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class SetNodeInvoke

        Public sessionId As String
    End Class

    ''' <summary>
    ''' The session string is the only value deleteNode sends.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("DeleteNodeInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class DeleteNodeInvoke

        Public sessionId As String
    End Class

    ''' <summary>
    ''' The user is selected by loginName within sessionId, as for SetOXOUserStateInvoke.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("GetOXOUserStateInvoke", "xmlapi.lormevan.com/oxo/types")> _
    Public Class GetOXOUserStateInvoke

        Public sessionId As String

        Public loginName As String
    End Class

    ''' <summary>
    ''' Shared by getOXOUserState and getOXOUserStateFromApp. Its oxoUserState field is a reference
    ''' that can be Nothing.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("GetOXOUserStateResult", "xmlapi.lormevan.com/oxo/types")> _
    Public Class GetOXOUserStateResult

        Public status As AlcStatus

        Public oxoUserState As OXOUserState
    End Class

    ''' <summary>
    ''' Named by SoapInclude on the proxy only: a user in short form.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("ShortOXOUser", "xmlapi.lormevan.com/oxo/types")> _
    Public Class ShortOXOUser

        ''' <summary>
        ''' No method here sends or returns this type directly. The serializer can still map it
        ''' because of the SoapInclude entry on the proxy.
        ''' </summary>
        Public loginName As String
    End Class

    ''' <summary>
    ''' Named by SoapInclude on the proxy only: a line the system refused.
    ''' </summary>
    <System.Xml.Serialization.SoapTypeAttribute("RejectedLine", "xmlapi.lormevan.com/oxo/types")> _
    Public Class RejectedLine

        ''' <summary>
        ''' Held as a String, so a value such as "+3312" keeps its plus sign and any leading zeros.
        ''' </summary>
        Public number As String
    End Class

End Namespace

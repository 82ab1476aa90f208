' Client proxy for a SOAP supervision web service, together with the document-literal types it
' sends and receives. XmlSupervisionService derives from SoapHttpClientProtocol: each operation
' has a blocking method that passes its single argument to Invoke and casts element 0 of the
' returned array, plus a Begin/End pair doing the same through BeginInvoke and EndInvoke.
' Operations take an Invoke object, a SubscribeInvoke or a bare sessionId string, and return
' SuperviseResult, SynchronizeResult, AlcStatus or arrays of Supervision or Device. The data
' classes expose public fields written as namespace-qualified elements; a value field paired with
' an XmlIgnore ...Specified Boolean is written only when that flag is True, and reading sets the
' flag when the element was present.
Option Strict Off
Option Explicit On

Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace SupervisionService

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, the binding attribute names
    ''' the SOAP binding the method attributes below belong to, and XmlInclude registers
    ''' AlcStaticState with the serializer for the calls made through this class.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="XmlSupervisionServiceSoap", [Namespace]:="http://xmlapi.lormevan.com/supervision"), _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(AlcStaticState))> _
    Public Class XmlSupervisionService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Every call is posted to whatever Url holds at call time, so callers reaching another
        ''' host assign Url after construction; the value set here is only the default.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            Me.Url = "http://localhost/services/xmlsrv/services/XmlSupervision"
        End Sub

        ''' <summary>
        ''' Document style with Literal use and Bare parameters makes the Invoke object itself the
        ''' whole SOAP body element, with no wrapping operation element, and reads the reply body as
        ''' one SuperviseResult; the first attribute argument is the SOAPAction value.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("supervise", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function supervise(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal invoke As Invoke) As <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> SuperviseResult
            ' Me. is required because the parameter is also named invoke and Visual Basic ignores
            ' case; the base Invoke serializes the argument array, posts it and returns the
            ' outputs, with the return value at element 0, while an error reply from the service
            ' raises a SoapException instead.
            Dim results() As Object = Me.Invoke("supervise", New Object() {invoke})
            Return CType(results(0), SuperviseResult)
        End Function

        ''' <summary>
        ''' Starts the same call without blocking; callback runs when the reply arrives, asyncState
        ''' comes back through IAsyncResult.AsyncState, and the result or any error only surfaces
        ''' when the IAsyncResult is passed to Endsupervise.
        ''' </summary>
        Public Function Beginsupervise(ByVal invoke As Invoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("supervise", New Object() {invoke}, callback, asyncState)
        End Function

        ''' <summary>
        ''' EndInvoke waits for the call if it is still running and rethrows any failure; element 0
        ''' then holds the SuperviseResult.
        ''' </summary>
        Public Function Endsupervise(ByVal asyncResult As System.IAsyncResult) As SuperviseResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), SuperviseResult)
        End Function

        ''' <summary>
        ''' Sends the same Invoke shape as supervise and returns the same SuperviseResult type; only
        ''' the action and operation name differ.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("unsupervise", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function unsupervise(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal invoke As Invoke) As <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> SuperviseResult
            Dim results() As Object = Me.Invoke("unsupervise", New Object() {invoke})
            Return CType(results(0), SuperviseResult)
        End Function

        Public Function Beginunsupervise(ByVal invoke As Invoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("unsupervise", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function Endunsupervise(ByVal asyncResult As System.IAsyncResult) As SuperviseResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), SuperviseResult)
        End Function

        ''' <summary>
        ''' Same request shape as supervise, but the reply is read as a SynchronizeResult.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("synchronize", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function synchronize(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal invoke As Invoke) As <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> SynchronizeResult
            Dim results() As Object = Me.Invoke("synchronize", New Object() {invoke})
            Return CType(results(0), SynchronizeResult)
        End Function

        Public Function Beginsynchronize(ByVal invoke As Invoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("synchronize", New Object() {invoke}, callback, asyncState)
        End Function

        Public Function Endsynchronize(ByVal asyncResult As System.IAsyncResult) As SynchronizeResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), SynchronizeResult)
        End Function

        ''' <summary>
        ''' The XmlElement name status on the return value means the reply body element called
        ''' status is read into the AlcStatus.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("subscribe", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function subscribe(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal SubscribeInvoke As SubscribeInvoke) As <System.Xml.Serialization.XmlElementAttribute("status", Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> AlcStatus
            Dim results() As Object = Me.Invoke("subscribe", New Object() {SubscribeInvoke})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function Beginsubscribe(ByVal SubscribeInvoke As SubscribeInvoke, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("subscribe", New Object() {SubscribeInvoke}, callback, asyncState)
        End Function

        Public Function Endsubscribe(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' With bare style the string itself becomes the body element, named after the parameter
        ''' sessionId; the same holds for snapshot and the two e_ operations below.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("unsubscribe", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function unsubscribe(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal sessionId As String) As <System.Xml.Serialization.XmlElementAttribute("status", Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> AlcStatus
            Dim results() As Object = Me.Invoke("unsubscribe", New Object() {sessionId})
            Return CType(results(0), AlcStatus)
        End Function

        Public Function Beginunsubscribe(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("unsubscribe", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function Endunsubscribe(ByVal asyncResult As System.IAsyncResult) As AlcStatus
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), AlcStatus)
        End Function

        ''' <summary>
        ''' Needs only a session id, yet returns the same SynchronizeResult type as synchronize.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("snapshot", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function snapshot(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal sessionId As String) As <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> SynchronizeResult
            Dim results() As Object = Me.Invoke("snapshot", New Object() {sessionId})
            Return CType(results(0), SynchronizeResult)
        End Function

        Public Function Beginsnapshot(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("snapshot", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function Endsnapshot(ByVal asyncResult As System.IAsyncResult) As SynchronizeResult
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), SynchronizeResult)
        End Function

        ''' <summary>
        ''' XmlArray names the wrapping element e_Supervisions and XmlArrayItem names each entry
        ''' Supervisions; IsNullable True lets the reply mark the array nil, in which case the cast
        ''' yields Nothing rather than an empty array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("e_Supervisions", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function e_Supervisions(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal sessionId As String) As <System.Xml.Serialization.XmlArrayAttribute("e_Supervisions", Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True), System.Xml.Serialization.XmlArrayItemAttribute("Supervisions", Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> Supervision()
            Dim results() As Object = Me.Invoke("e_Supervisions", New Object() {sessionId})
            Return CType(results(0), Supervision())
        End Function

        Public Function Begine_Supervisions(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_Supervisions", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function Ende_Supervisions(ByVal asyncResult As System.IAsyncResult) As Supervision()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Supervision())
        End Function

        ''' <summary>
        ''' XmlArrayItem gives no element name, so each entry takes its name from the item type,
        ''' Device; a nil array again comes back as Nothing.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("e_Devices", RequestNamespace:="http://xmlapi.lormevan.com/supervision/types", ResponseNamespace:="http://xmlapi.lormevan.com/supervision/types", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Bare)> _
        Public Function e_Devices(<System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> ByVal sessionId As String) As <System.Xml.Serialization.XmlArrayAttribute("e_Devices", Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True), System.Xml.Serialization.XmlArrayItemAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> Device()
            Dim results() As Object = Me.Invoke("e_Devices", New Object() {sessionId})
            Return CType(results(0), Device())
        End Function

        Public Function Begine_Devices(ByVal sessionId As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("e_Devices", New Object() {sessionId}, callback, asyncState)
        End Function

        Public Function Ende_Devices(ByVal asyncResult As System.IAsyncResult) As Device()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Device())
        End Function
    End Class

    ''' <summary>
    ''' Request body shared by supervise, unsupervise and synchronize.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class Invoke

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public sessionId As String

        ''' <summary>
        ''' A Nothing array is written as a nil element rather than left out, while IsNullable False
        ''' on the items means no entry is written as nil; lines follows the same rules.
        ''' </summary>
        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True), System.Xml.Serialization.XmlArrayItemAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=False)> _
        Public sites() As Integer

        <System.Xml.Serialization.XmlArrayAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True), System.Xml.Serialization.XmlArrayItemAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=False)> _
        Public lines() As String

        ''' <summary>
        ''' devStatus goes out only when devStatusSpecified is True: setting devStatus to True but
        ''' leaving the flag False sends no devStatus element at all.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public devStatus As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public devStatusSpecified As Boolean
    End Class

    ''' <summary>
    ''' Same field names as the messaging SubscribeInvoke but a separate type; subscribeId has no
    ''' Specified flag, so it is always written, as 0 when unset.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class SubscribeInvoke

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public sessionId As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public subscribeId As Long
    End Class

    ''' <summary>
    ''' One entry of the e_Devices reply; neither field has a Specified flag, so both are always
    ''' written.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class Device

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public number As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public status As AlcDeviceStatus

    End Class

    ''' <summary>
    ''' Each flag is paired with its Specified field; for example, a reply holding only an incoming
    ''' element leaves incoming and incomingSpecified set, while external, redirected and answered
    ''' stay False with their Specified flags False, so False and absent can be told apart.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class CallType

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public incoming As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public incomingSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public external As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public externalSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public redirected As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public redirectedSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public answered As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public answeredSpecified As Boolean
    End Class

    ''' <summary>
    ''' callState follows the Specified rule, while callType is nullable: Nothing is written as a
    ''' nil element rather than omitted.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class AlcDynamicState

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public callState As CallState

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public callStateSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public callType As CallType
    End Class

    ''' <summary>
    ''' The string fields are nullable and written as nil when Nothing; type, duration and
    ''' targetType are value fields that are sent only when their Specified flag is True.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class AlcForwardState

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public sessionId As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public type As AlcForwardType

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public typeSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public targetNumber As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public duration As Integer

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public durationSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public firstName As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public name As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public targetType As AlcForwardTargetType

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public targetTypeSpecified As Boolean
    End Class

    ''' <summary>
    ''' XmlInclude lets a member declared as AlcStaticState carry an AlcStaticStateEx instance; the
    ''' serializer then marks the element with the derived type so it is read back as that subclass.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types"), _
    System.Xml.Serialization.XmlIncludeAttribute(GetType(AlcStaticStateEx))> _
    Public Class AlcStaticState

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public campOnActivated As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public campOnActivatedSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public doNotDisturbActivated As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public doNotDisturbActivatedSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public forwardState As AlcForwardState

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public locked As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public lockedSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public overflowType As AlcOverflowType

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public overflowTypeSpecified As Boolean

        ''' <summary>
        ''' associate has no Specified flag; a Nothing value is written as a nil element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public associate As String
    End Class

    ''' <summary>
    ''' Adds two more Specified-gated flags to the inherited static state.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class AlcStaticStateEx
        Inherits AlcStaticState

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public outOfServicePhysic As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public outOfServicePhysicSpecified As Boolean

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public outOfServiceLogic As Boolean

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public outOfServiceLogicSpecified As Boolean
    End Class

    ''' <summary>
    ''' One entry of the e_Supervisions reply; staticState is declared directly as AlcStaticStateEx,
    ''' so the subclass fields are always available without a cast.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute(Namespace:="http://xmlapi.lormevan.com/supervision/types")> _
    Public Class Supervision

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public number As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public staticState As AlcStaticStateEx

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public dynamicState As AlcDynamicState

        ''' <summary>
        ''' Sent only when nomadModeSpecified is True, following the same rule as the other value
        ''' fields.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public nomadMode As NomadMode

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public nomadModeSpecified As Boolean

        ''' <summary>
        ''' Ext1 is written as nil when Nothing, while Ext2 is a Long gated by Ext2Specified.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified, IsNullable:=True)> _
        Public Ext1 As String

        <System.Xml.Serialization.XmlElementAttribute(Form:=System.Xml.Schema.XmlSchemaForm.Qualified)> _
        Public Ext2 As Long

        <System.Xml.Serialization.XmlIgnoreAttribute()> _
        Public Ext2Specified As Boolean
    End Class

End Namespace

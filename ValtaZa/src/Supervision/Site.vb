Imports System.Threading
Imports ValtaZa.Configuration

'------------------------------>
'Are we allow to touch that ?<-
'-<----------------------------

Namespace Supervision

    ''' <summary>
    ''' A class that handles device connection to one AXE and its port reservation list.
    ''' This class interacts between ValtaZa.Supervision.SiteCollection and listener for connect related operation (such as logoff / off >hook / hangup / etc...)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class Site

#Region " Declarations "

        Public Event DeviceCreation As DeviceEventHandler
        Public Event DeviceDeletion As DeviceEventHandler
        ''' <summary>
        ''' Raised with this site as sender in two ways: by the ConnectionStatus setter only when
        ''' the value really changes, and by m_Listener_ConnectionStatus on every notification from
        ''' the listener.
        ''' </summary>
        Public Event ConnectionStatusChangeEventHandler(ByVal sender As Object, ByVal CnxStatus As ConnectionStatusEventArgs)

        Private m_ConnectionMode As ConnectionMode

        Private m_siteColl As SiteCollection

        ''' <summary>
        ''' Node whose properties and users feed InitializeSite and InitializeDeviceCollection; when
        ''' it is Nothing both methods skip all reading.
        ''' </summary>
        Private m_Node As AocCS.CSNode
        ''' <summary>
        ''' Central services object taken from the site collection; it supplies connection
        ''' parameters for local sites and re-reads the node profile on a device list refresh.
        ''' </summary>
        Private m_AocCS As AocCS.CaocCentralServices
        Private m_ProxySettings As ProxySettings = Nothing

        ''' <summary>
        ''' Declared WithEvents so m_Listener_ConnectionStatus is attached to whichever listener
        ''' Connect assigns here; setting it to Nothing in Disconnect detaches that handler.
        ''' </summary>
        Private WithEvents m_Listener As IListener

        ' We fill our site from our initialization. The parameters was set from configuration files.
        Private m_GUID As String
        Private m_Name As String
        ''' <summary>
        ''' Starts empty so InitializeSite can tell whether the central services lookup for a local
        ''' site produced an address before it falls back to the node's own IPaddress property.
        ''' </summary>
        Private m_IPAddress As String = String.Empty
        Private m_Port As String
        Private m_siteLocation As SiteLocation
        Private m_siteReference As Boolean
        Private m_AvailableLanguages() As String
        ''' <summary>
        ''' A site starts out of service; only the ConnectionStatus setter and the listener handler
        ''' change this value.
        ''' </summary>
        Private m_CnxStatus As ConnectionStatus = ConnectionStatus.OutOfService

        Private m_Devices As DeviceCollection
        Private m_supervision As SupervisionManager
        ''' <summary>
        ''' Created signaled; Connect resets it, and its retry wait ends early as soon as Disconnect
        ''' sets it again, which is how a pending automatic connection is abandoned.
        ''' </summary>
        Private m_EventDisconnect As New ManualResetEvent(True)

        Protected Const Http As String = "http://"
        Protected Const Https As String = "https://"
        Protected Const BaseAddress As String = "/services/"
        Protected Const FrameworkBaseAddress As String = "/services/xmlsrv/services/"
        Protected Const ConventionalHttpPort As String = ":80"
        Protected Const DirectPort As String = ":8892"

#End Region

#Region " Constructors "

        Public Sub New(ByVal _node As AocCS.CSNode, ByVal siteColl As SiteCollection)

            ' The collection, supervision manager and central services are stored first because
            ' InitializeSite calls m_AocCS for local sites, and the device refresh later re-reads
            ' the node profile by the GUID that InitializeSite fills in.
            Me.SiteCollection = siteColl
            Me.Supervision = siteColl.Supervision

            m_AocCS = siteColl.AocCentralServices
            m_Node = _node

            ' Site fields must be read before the device collection is built, since the device
            ' refresh path needs m_GUID.
            InitializeSite()
            InitializeDeviceCollection()

        End Sub

#End Region

#Region " Properties "

        Private Property SiteCollection() As SiteCollection
            Get
                Return m_siteColl
            End Get
            Set(ByVal Value As SiteCollection)
                m_siteColl = Value
            End Set
        End Property

        Private Property Node() As AocCS.CSNode
            Get
                Return m_Node
            End Get
            Set(ByVal Value As AocCS.CSNode)
                m_Node = Value
            End Set
        End Property

        Public Property AocCentralServices() As AocCS.CaocCentralServices
            Get
                Return m_AocCS
            End Get
            Set(ByVal value As AocCS.CaocCentralServices)
                m_AocCS = value
            End Set
        End Property

        Public Property ProxySettings() As ProxySettings
            Get
                ' Created lazily on first read so Connect and CheckCapability can take Proxy from
                ' it without checking for Nothing.
                If m_ProxySettings Is Nothing Then
                    m_ProxySettings = New ProxySettings()
                End If
                Return m_ProxySettings
            End Get
            Set(ByVal Value As ProxySettings)
                ' Do  we store the value ????
            End Set
        End Property

        Public Property GUID() As String
            Get
                Return m_GUID
            End Get
            Set(ByVal Value As String)
                m_GUID = Value
            End Set
        End Property

        Public Property Name() As String
            Get
                Return m_Name
            End Get
            Set(ByVal Value As String)
                m_Name = Value
            End Set
        End Property

        Public Property IPAddress() As String
            Get
                Return m_IPAddress
            End Get
            Set(ByVal Value As String)
                m_IPAddress = Value
            End Set
        End Property

        Public Property Port() As String
            Get
                Return m_Port
            End Get
            Set(ByVal Value As String)
                m_Port = Value
            End Set
        End Property

        Public Property Location() As SiteLocation
            Get
                Return m_siteLocation
            End Get
            Set(ByVal Value As SiteLocation)
                m_siteLocation = Value
            End Set
        End Property

        Public Property Reference() As Boolean
            Get
                Return m_siteReference
            End Get
            Set(ByVal Value As Boolean)
                m_siteReference = Value
            End Set
        End Property

        Public Property Devices() As DeviceCollection
            Get
                ' Created lazily so the device loop in InitializeDeviceCollection can enumerate
                ' Me.Devices even when it was set to Nothing.
                If m_Devices Is Nothing Then m_Devices = New DeviceCollection(Me)
                Return m_Devices
            End Get
            Set(ByVal Value As DeviceCollection)
                m_Devices = Value
            End Set
        End Property

        Public Property AvailableLanguages() As String()
            Get
                Return m_AvailableLanguages
            End Get
            Set(ByVal Value As String())
                m_AvailableLanguages = Value
            End Set
        End Property

        Public Property ConnectionStatus() As ConnectionStatus
            Get
                Return m_CnxStatus
            End Get
            Set(ByVal Value As ConnectionStatus)
                ' Assigning the current value again raises nothing, so subscribers only hear real
                ' transitions, e.g. setting OutOfService while already OutOfService is silent.
                If Not (m_CnxStatus = Value) Then
                    m_CnxStatus = Value
                    RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(m_CnxStatus))
                End If
            End Set
        End Property

#End Region

#Region " Method "

        Public Function UpdateDeviceList() As Boolean

            ' Passes True so the node profile may be re-read from central services before users
            ' are merged; devices already known by number are renamed and unknown numbers are
            ' added.
            InitializeDeviceCollection(True)

        End Function

#End Region

#Region " Properties "

        Public Property Supervision() As SupervisionManager
            Get
                Return m_supervision
            End Get
            Set(ByVal value As SupervisionManager)
                m_supervision = value
            End Set
        End Property

#End Region

#Region " Initializing "

        ''' <summary>
        ''' Initialisation of our current site, taking general user data from Aocs
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function InitializeSite() As Boolean
            Dim propRead As Integer = 0
            Dim PortHttp As Integer = 0
            Dim PortHttps As Integer = 0
            Dim SiteType As Integer

            ' Without a node nothing is read and every field keeps its declared default, such as
            ' the empty IP address.
            If Not (Me.m_Node Is Nothing) Then

                ' Pattern used for every read below: a return of 0 is treated as a successful
                ' call, and a propRead of 0 then means the property was absent, so the field is
                ' set to an empty string rather than left with whatever the out parameter held.
                If m_Node.ReadPropertyString("Guid", m_GUID, propRead) = 0 Then
                    If propRead = 0 Then
                        m_GUID = ""
                    End If
                End If

                If m_Node.ReadPropertyString("Name", m_Name, propRead) = 0 Then
                    If propRead = 0 Then
                        m_Name = ""
                    End If
                End If


                ' SiteType is tested as bit flags: bit value 8 selects Local and bit value 2 marks
                ' the reference site. For example 10 (8 + 2) gives a local reference site, 2 gives
                ' a remote reference site and 0 a remote, non-reference site.
                If m_Node.ReadPropertyInt("SiteType", SiteType, propRead) = 0 Then
                    If SiteType And 8 Then
                        m_siteLocation = SiteLocation.Local
                    Else
                        m_siteLocation = SiteLocation.Remote
                    End If
                    If SiteType And 2 Then
                        m_siteReference = True
                    Else
                        m_siteReference = False
                    End If
                End If

                ' A local site first takes its address and port from the central services
                ' connection parameters; a non-zero return leaves the address empty.
                If m_siteLocation = SiteLocation.Local Then
                    Dim sIPAddress As String = String.Empty
                    Dim sPort As Integer
                    Dim iprotocol As Integer
                    If m_AocCS.GetConnectionParameters(sIPAddress, sPort, iprotocol) = 0 Then
                        m_IPAddress = sIPAddress
                        m_Port = CStr(sPort)
                    End If
                End If


                ' Languages are read from the node for every site, whatever its location.
                m_Node.GetAvailableLanguages(m_AvailableLanguages)

                ' Node properties are read for every remote site, and for a local site only when
                ' the central services lookup left the address empty.
                If (m_siteLocation = SiteLocation.Local And m_IPAddress = String.Empty) Or m_siteLocation = SiteLocation.Remote Then

                    If m_Node.ReadPropertyString("IPaddress", m_IPAddress, propRead) = 0 Then
                        If propRead = 0 Then
                            m_IPAddress = ""
                        End If
                    End If

                    If m_Node.ReadPropertyInt("HttpsPort", PortHttps, propRead) = 0 Then
                        If propRead = 0 Then PortHttps = 0
                    End If

                    ' An HttpsPort of -1 makes the code fall back to HttpPort. E.g. HttpsPort 443
                    ' gives m_Port "443"; HttpsPort -1 with HttpPort 8080 gives "8080"; an absent
                    ' HttpsPort becomes "0", which SetAddress turns into an https URL without an
                    ' explicit port.
                    If PortHttps = -1 Then
                        If m_Node.ReadPropertyInt("HttpPort", PortHttp, propRead) = 0 Then
                            If propRead = 0 Then
                                PortHttp = 0
                            End If

                        End If
                        m_Port = PortHttp.ToString()
                    Else
                        m_Port = PortHttps.ToString()
                    End If
                End If
            End If

            Return False
        End Function

        ''' <summary>
        ''' Initialize Device collection for languages and device setup
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function InitializeDeviceCollection(Optional ByVal bReReadUsers As Boolean = False) As Boolean


            ' Reused by every property read in the loop; each call overwrites it.
            Dim propRead As Integer

            If m_Devices Is Nothing Then
                m_Devices = New DeviceCollection(Me)
            End If
            If Not (Me.m_Node Is Nothing) Then

                ' Only on an explicit refresh: when the node's NodeInfo property reads as 0, the
                ' profile for this site's GUID is re-read from central services before the user
                ' list is fetched, and success is logged.
                If bReReadUsers Then
                    Dim nodeInfoRead As Integer
                    Dim nodeInfoPresent As Integer
                    If m_Node.ReadPropertyInt("NodeInfo", nodeInfoPresent, nodeInfoRead) = 0 Then
                        If nodeInfoPresent = 0 Then
                            If AocCentralServices.ReReadNodeProfile(m_GUID) = 0 Then
                                MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Information, AocCommon.Category.Method, "Node Synchronization done")
                            End If
                        End If
                    End If
                End If

                Dim aUsers() As AocCS.CSShortUser = Nothing

                ' If the users call does not return 0, or returns no array, the device collection
                ' is left as it was.
                If m_Node.GetShortUsers(aUsers) = 0 Then
                    Dim sFirstName As String = String.Empty
                    Dim sName As String = String.Empty
                    Dim sPrimaryNumber As String = String.Empty
                    If Not (aUsers Is Nothing) Then


                        ' Each user is matched to an existing device by primary number, so a
                        ' refresh keeps existing device objects and only updates their names;
                        ' devices whose numbers no longer appear are not removed here.
                        For Each ashortUser As AocCS.CSShortUser In aUsers

                            If ashortUser.ReadPropertyString("User_name", sName, propRead) = 0 Then
                                If propRead = 0 Then
                                    sName = ""
                                End If
                            End If

                            If ashortUser.ReadPropertyString("User_firstName", sFirstName, propRead) = 0 Then
                                If propRead = 0 Then
                                    sFirstName = ""
                                End If
                            End If

                            If ashortUser.ReadPropertyString("User_mainNumber", sPrimaryNumber, propRead) = 0 Then
                                If propRead = 0 Then
                                    sPrimaryNumber = ""
                                End If
                            End If

                            Dim bFound As Boolean = False

                            For Each Dev As Device In Me.Devices
                                ' The number comparison is an exact String.Equals match; the first
                                ' matching device is updated and the search stops.
                                If Not Dev Is Nothing AndAlso Dev.Number.Equals(sPrimaryNumber) Then
                                    bFound = True
                                    Dev.Name = sName
                                    Dev.Firstname = sFirstName
                                    Exit For
                                End If
                            Next Dev

                            If Not bFound Then
                                ' The new device is bound to this site and keeps the name, first
                                ' name and number just read.
                                Me.Devices.AddDevice(New Device(sName, sFirstName, sPrimaryNumber, Me))
                            End If

                        Next ashortUser
                    End If


                End If
            Else
                Return False
            End If


        End Function

#End Region

#Region " Disposal "

        Public Function Connect() As Boolean
            ' Automatic mode makes Connect probe the server to choose between polling and SOAP
            ' event listeners.
            Return Me.Connect(ConnectionMode.Automatic)
        End Function

        Public Function Connect(ByVal CnxMode As ConnectionMode) As Boolean
            Dim retval As Boolean 'The return value (True /False) specifies if the site has been connected.
            ' Connect method to site from listener factory

            ' Disconnection Manual Event
            ' Connection should be done event by event ... So reset signal state after each connection loop
            m_EventDisconnect.Reset()

            ' Keeps probing while CheckCapability returns Automatic, which happens for XML or web
            ' errors and for SOAP header faults other than "Server fault". Each retry waits up to
            ' 30 seconds; if Disconnect signals the event meanwhile, WaitAll returns True and
            ' Connect gives up with False, while a timeout returns False and the probe runs again.
            While CnxMode = ConnectionMode.Automatic
                CnxMode = CheckCapability()
                If CnxMode = ConnectionMode.Automatic Then
                    If WaitHandle.WaitAll(New ManualResetEvent() {m_EventDisconnect}, 30000, True) Then
                        ' Waiting for site disconnection
                        Return False
                    End If
                End If
            End While

            ' Automatic Only at site application level ( Siteapp Automaticall switch to HTTP or HTTPS depending of the site config )
            ' At Site level, there is no need of an automatic mode.
            Select Case CnxMode
                ' The listener type depends on both the mode and the location read in
                ' InitializeSite; each listener receives this site and the proxy from
                ' ProxySettings.
                Case ConnectionMode.Pooling
                    Select Case m_siteLocation
                        Case SiteLocation.Local
                            m_Listener = New Listeners.PoolingLocalListener(Me, Me.ProxySettings.Proxy)
                        Case SiteLocation.Remote
                            m_Listener = New Listeners.PoolingRemoteListener(Me, Me.ProxySettings.Proxy)
                    End Select

                Case ConnectionMode.HttpSoapEvent
                    Select Case m_siteLocation
                        Case SiteLocation.Local
                            m_Listener = New Listeners.HttpSoapEventLocalListener(Me, Me.ProxySettings.Proxy)
                        Case SiteLocation.Remote
                            m_Listener = New Listeners.HttpSoapEventRemoteListener(Me, Me.ProxySettings.Proxy)
                    End Select

                ' The simulation listener is loaded by reflection from a separate assembly;
                ' failures to load it, find the type, create it or cast it are logged, and
                ' m_Listener is then not replaced.
                Case ConnectionMode.Simulation

                    Dim assSimuListener As System.Reflection.Assembly
                    Dim typSimuListener As Type = Nothing

                    Dim objSimuListener As Object

                    Try

                        assSimuListener = System.Reflection.Assembly.Load("SupervisionTestListener, Version=6.0.1001.0, Culture=neutral, PublicKeyToken=fa3eb569296d0a40")

                        If Not (assSimuListener Is Nothing) Then
                            typSimuListener = assSimuListener.GetType("Lormevan.Telephony.Pimphony.SupervisionTestListener.TestListener")
                        End If
                    Catch ex As Exception
                        MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.[Error], AocCommon.Category.Exception, "ListenerConnection exception occur " & ex.ToString())
                    End Try

                    Try

                        If Not (typSimuListener Is Nothing) Then

                            objSimuListener = System.Activator.CreateInstance(typSimuListener)
                            m_Listener = CType(objSimuListener, IListener)

                        End If
                    Catch ex As Exception
                        MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.[Error], AocCommon.Category.Exception, "ListenerConnection exception occur " & ex.ToString())
                    End Try


                Case Else
                    retval = False
            End Select

            ' Here we had the default connection mode if needed
            If m_Listener Is Nothing Then
                ' When no listener was set, for example after a failed simulation load, a local
                ' polling listener without a proxy is used.
                m_Listener = New Listeners.PoolingLocalListener(Me, Nothing)
            End If

            ' The result of Connect is whatever the chosen listener's Connect returns.
            retval = m_Listener.Connect()

            Return retval

        End Function

        Public Function Disconnect() As Boolean

            ' Set the signal state to signal ( call ) each waiting thread
            m_EventDisconnect.Set()


            ' The event is set before this block, so a Connect blocked in its retry wait wakes and
            ' returns False; the listener is then disconnected, disposed and released so a later
            ' Connect builds a new one. True is returned even when there was no listener.
            If Not (m_Listener Is Nothing) Then
                m_Listener.Disconnect()
                m_Listener.Dispose()
                m_Listener = Nothing
            End If

            Return True

        End Function

#End Region

#Region " Techniques "

        Private Function CheckCapability() As ConnectionMode

            Dim retMode As ConnectionMode
            ' The client is created through RetryProxy.CreateProxy and cast to the generated
            ' service type before its URL and proxy are set.
            Dim cCheck As SupervisionService.XmlSupervisionService = CType(RetryProxy.CreateProxy(GetType(SupervisionService.XmlSupervisionService)), SupervisionService.XmlSupervisionService)

            Try
                ' ServicePointManager settings are process-wide, so these also apply to every
                ' other HTTP request made in this process, not only to this probe.
                Net.ServicePointManager.CertificatePolicy = New Configuration.CertificateValidation
                System.Net.ServicePointManager.Expect100Continue = False
                System.Net.ServicePointManager.UseNagleAlgorithm = False
                cCheck.Proxy = ProxySettings.Proxy
                cCheck.Url = SetAddress() & "XmlSupervision"
                ' snapshot("-1") serves as the capability probe: a status code of 55 selects SOAP
                ' event mode, while any other code, a missing status or a missing result selects
                ' polling.
                Dim result As SupervisionService.SynchronizeResult = cCheck.snapshot("-1")
                If Not (result Is Nothing) Then
                    If Not (result.status Is Nothing) Then
                        If result.status.code = 55 Then
                            retMode = ConnectionMode.HttpSoapEvent
                        Else
                            retMode = ConnectionMode.Pooling
                        End If
                    Else
                        retMode = ConnectionMode.Pooling
                    End If
                Else
                    retMode = ConnectionMode.Pooling
                End If

            Catch soapHeaderEx As System.Web.Services.Protocols.SoapHeaderException
                ' A SOAP header fault with message "Server fault" means the server answered, so
                ' polling is chosen; other header faults return Automatic, which makes Connect
                ' wait and probe again.
                If soapHeaderEx.Message.Equals("Server fault") Then
                    retMode = ConnectionMode.Pooling
                Else
                    retMode = ConnectionMode.Automatic
                End If
            Catch ex As System.Xml.XmlException
                MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Error, AocCommon.Category.Exception, "ListenerConnection XmlException occur " & ex.ToString())
                If Not (cCheck Is Nothing) Then
                    MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Error, AocCommon.Category.Exception, "Url: " & cCheck.Url)
                End If
                retMode = ConnectionMode.Automatic
            Catch ex As System.Net.WebException
                MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Error, AocCommon.Category.Exception, "ListenerConnection WebException occur " & ex.ToString())
                If Not (cCheck Is Nothing) Then
                    MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Error, AocCommon.Category.Exception, "Url: " & cCheck.Url)
                End If

                If ex.Status = Net.WebExceptionStatus.ProtocolError Then
                    Select Case DirectCast(ex.Response, Net.HttpWebResponse).StatusCode
                        Case Net.HttpStatusCode.ServiceUnavailable

                        Case Net.HttpStatusCode.InternalServerError

                    End Select
                End If
                ' Transport errors return Automatic so Connect retries after its wait instead of
                ' picking a listener.
                retMode = ConnectionMode.Automatic
            Catch ex As Exception
                MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Error, AocCommon.Category.Exception, "ListenerConnection Exception occur " & ex.ToString())
                ' Any other exception falls back to polling rather than retrying.
                retMode = ConnectionMode.Pooling
            End Try

            ' The chosen mode is logged with the site address so each probe result can be traced
            ' per site.
            MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Information, AocCommon.Category.Method, "CheckCapability return Connection mode: " & retMode.ToString() & " For Site: " & m_IPAddress)

            Return retMode

        End Function

        ''' <summary>
        ''' Copies the listener's status straight into the field, bypassing the property's change
        ''' check, so this site's event fires on every listener notification, even repeated ones.
        ''' </summary>
        Private Sub m_Listener_ConnectionStatus(ByVal sender As Object, ByVal CnxStatus As ConnectionStatusEventArgs) Handles m_Listener.ConnectionStatusChangeEventHandler

            m_CnxStatus = CnxStatus.ConnectionStatus

            RaiseEvent ConnectionStatusChangeEventHandler(Me, CnxStatus)

        End Sub

        Private Function SetAddress() As String

            Dim baseUri As String = ""
            ' We set http or https address, from the configured port
            If m_Port.Equals("80") Then
                baseUri = Http & m_IPAddress & FrameworkBaseAddress
            ElseIf m_Port.Equals("0") Or m_Port.Length = 0 Then
                baseUri = Https & m_IPAddress & FrameworkBaseAddress
            Else
                If m_Port.EndsWith("443") Then
                    baseUri = Https & m_IPAddress & ":" & m_Port & FrameworkBaseAddress
                Else
                    baseUri = Http & m_IPAddress & ":" & m_Port & FrameworkBaseAddress
                End If
            End If

            ' The URL is logged on every call, so each capability probe leaves the address it used
            ' in the log.
            MyGLog.Add(AocCommon.Assembly.Supervision, AocCommon.Severity.Information, AocCommon.Category.Method, "Using URL: " & baseUri)

            Return baseUri

        End Function

#End Region

    End Class

End Namespace

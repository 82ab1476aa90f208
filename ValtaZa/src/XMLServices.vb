' Wraps five web service proxies (application, Oxo, phone, messaging and supervision) behind one
' object that holds the host, the ports, the phone session and the voice-mail session. Setting
' Hostname, Port or PortType raises private events that this object handles on itself, and those
' handlers rebuild every proxy URL. Login opens or rechecks the phone session. Starting the event
' channel yields a subscription ID, and the response that carries it drives the phone subscribe.
' Logout stops the channel before closing the messaging and phone sessions. A lost channel is torn
' down on a pool thread and restarted after a wait, and most wrappers log exceptions and return
' Nothing instead of throwing.
Imports AocCommon
Imports ValtaZa.Configuration

''' <summary>
''' ComVisible(False) keeps this class out of COM type exposure even when its assembly is registered
''' for COM.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class XMLServices

    ' We want 'Me' synchronized in our events.
#Region "Synchronized Events from waitproc"

    Public Event MessagingEventSubscribed()
    ''' <summary>
    ''' Pairs a thread-pool wait registration with the instance it serves, so the Shared callbacks
    ''' LinkDownWaitProc and WaitProc can reach instance state and unregister a wait.
    ''' </summary>
    Private Class TaskInfo
        Public Handle As Threading.RegisteredWaitHandle = Nothing
        Public service As XMLServices = Nothing
    End Class

    ''' <summary>
    ''' Shared by all instances and created unsignalled. The link-down wait registers on it with a
    ''' zero timeout, so its callback is queued at once rather than waiting for a signal.
    ''' </summary>
    Private Shared m_SoapEventLinkDownTriggerEvt As New Threading.ManualResetEvent(False)

    ''' <summary>
    ''' OnStartSubscribeAppResponse raises this with the server's subscription ID. PhoneSubscription
    ''' handles it through m_InstanceOnMe, and it raises the event again itself after a code 55
    ''' answer.
    ''' </summary>
    Private Event OnSubscription(ByVal SubscribeID As Long)
    Private Event OnUnSubscription()
    ''' <summary>
    ''' Raised through OnMonitoringStop when the event channel ends, both after a link down and when
    ''' PhoneEventUnSubscription stops a running channel.
    ''' </summary>
    Public Event MonitoringStop()
    Public Event OnMailBoxState(ByVal EvtMailBoxState As MessagingService.MailBoxStateEvent)
    ''' <summary>
    ''' The private change events are raised only by property setters. The per-service handlers
    ''' below bind to them through m_InstanceOnMe and rewrite their proxy URL each time.
    ''' </summary>
    Private Event OnPortChange(ByVal port As String)
    Public Event OnSupervisions(ByVal EvtSupervisions() As SupervisionService.Supervision)
    Public Event PhoneEventSubscribed()
    Public Event OnCallState(ByVal EvtcallState As PhoneService.CallEvent)
    Public Event PhoneEventUnSubscribed()
    Public Event OnCallChange(ByVal EvtcallChangedState As PhoneService.callChangedEvent)
    Public Event OnUnanswdCallNotif(ByVal EvtUnanswerCallNotif As PhoneService.UnansweredCallEvent)
    Public Event MessagingEventUnSubscribed()
    Private Event OnHostNameChange(ByVal hostname As String)
    Public Event OnNomadeState(ByVal EvtNomadeState As PhoneService.NomadeStateEvent)
    Public Event OnDevices(ByVal EvtDevices() As SupervisionService.Device)
    Public Event OnPersonalAttendantState(ByVal EvtPersonalAttendantState As PhoneService.PersonalAttendantStateEvent)
    Public Event OnPhoneStaticState2(ByVal EvtStaticState2 As PhoneService.PhoneStaticStateEvent2)
    Public Event OnMailNotif(ByVal EvtMailNotif As ValtaZa.MessagingService.MailNotifEvent)
    Private Event OnPortTypeChange(ByVal type As Integer)
    Private Event OnEvtPortChange(ByVal port As String)
    Private Event OnEvtPortTypeChange(ByVal type As Integer)
    Public Event OnPhoneStaticState(ByVal EvtStaticState As PhoneService.PhoneStaticStateEvent)
    ''' <summary>
    ''' Raised from PhoneLogin right after a fresh login, carrying the line number from the login
    ''' answer; it is not raised when an existing session is reused.
    ''' </summary>
    Public Event OnUserInformation(ByVal CurrentLineNumber As String)

#End Region

#Region "Variables"
    ''' <summary>
    ''' Built once in the constructor. Its Proxy value is assigned to each service proxy when that
    ''' proxy is created, and to each new OtsSoapEvent channel.
    ''' </summary>
    Private WithEvents m_ProxySettings As ProxySettings
    ''' <summary>
    ''' Holds Me so that Handles clauses can bind this object's own private events; the constructor
    ''' assigns it before any setter can raise them.
    ''' </summary>
    Private WithEvents m_InstanceOnMe As XMLServices

    Private m_UserLogin As String
    Private m_Password As String
    Private m_bIsSecure As Boolean
    Private m_HostName As String = "localhost"
    Private m_Port As String = "80"
    ''' <summary>
    ''' 0 selects http and any other value selects https. SetAddress overwrites this field when the
    ''' port text is "0" or "80".
    ''' </summary>
    Private m_PortType As Integer = 0
    Private m_EvtPort As String = "80"
    Private m_EvtPortType As Integer = 0
    ''' <summary>
    ''' The phone-side session, which most Oxo and supervision calls also send. An empty string
    ''' means no session, and PhoneLogin contacts the login service only in that case.
    ''' </summary>
    Private m_SessionID As String
    ''' <summary>
    ''' The voice-mail session used by the messaging calls; an empty string means messaging is not
    ''' logged in.
    ''' </summary>
    Private m_VMSessionID As String

    Private Const Http As String = "http://"
    Private Const Https As String = "https://"
    Private Const BaseAddress As String = "/services/"
    ''' <summary>
    ''' Each proxy URL is scheme, host, optional port, this path, then a service name such as
    ''' XmlPhone.
    ''' </summary>
    Private Const FrameworkBaseAddress As String = "/services/xmlsrv/services/"
    Private Const ConventionalHttpPort As String = ":80"
    Private Const DirectPort As String = ":8892"

    ''' <summary>
    ''' The application subscription ID from the event channel, where -1 means none. It is set to -1
    ''' at construction and by EventStopSubscribe, and to the server's value by
    ''' OnStartSubscribeAppResponse.
    ''' </summary>
    Private m_EventSubscribeID As Long
    ''' <summary>
    ''' True while the application itself is stopping the channel. OnSoapEventLinkDown and
    ''' LinkDownWaitProc read it to skip the restart, and EventStartSubscribe sets it back to False.
    ''' </summary>
    Private m_EvtStopRequested As Boolean = False
#End Region

    Public Sub New()
        Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, "XmlService instance creation")

        ' Must be set before anything raises the private change events, since they reach their
        ' handlers only through this WithEvents field.
        m_InstanceOnMe = Me

        m_SessionID = ""
        m_VMSessionID = ""

        ' ServicePointManager settings are process-wide, so each new instance reapplies them to
        ' all HTTP traffic in the process; the connection limit applies per endpoint.
        Net.ServicePointManager.DefaultConnectionLimit = 10    '10 connections to server per service.
        Net.ServicePointManager.CertificatePolicy = New ValtaZa.Configuration.CertificateValidation
        ' With Expect100Continue off, POST bodies go out at once instead of after a 100-Continue
        ' reply. With Nagle off, small SOAP requests are not held back to be coalesced.
        Net.ServicePointManager.Expect100Continue = False
        Net.ServicePointManager.UseNagleAlgorithm = False

        ' Created before the Initialize calls below, which read its Proxy.
        m_ProxySettings = New ValtaZa.Configuration.ProxySettings

        ' Login services and related services
        InitializeAppService(m_ProxySettings)
        ' No proxy gets a Url here. Each one receives a Url only when Hostname, Port or PortType
        ' is later set, because only the change handlers compute URLs.
        InitializePhoneService(m_ProxySettings)
        InitializeMessagingService(m_ProxySettings)
        InitializeOxoService(m_ProxySettings)
        InitializeSupervisionService(m_ProxySettings)
    End Sub

    ''' <summary>
    ''' Ends the session when an application subscription ID exists, then releases the most recent
    ''' link-down wait registration, if there is one.
    ''' </summary>
    Private Sub Terminate()
        If m_EventSubscribeID <> -1 Then
            Logout()
        End If

        If m_LinkDownTask IsNot Nothing AndAlso Not m_LinkDownTask.Handle Is Nothing Then
            m_LinkDownTask.Handle.Unregister(Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The login name used by PhoneLogin. MessagingLogin compares its VMNumber with this value to
    ''' decide whether to open the event channel.
    ''' </summary>
    Public Property UserLogin() As String
        Get
            Return m_UserLogin
        End Get

        Set(ByVal Value As String)
            m_UserLogin = Value
        End Set
    End Property

    ''' <summary>
    ''' The phone password. PhoneLogin logs in only when both this and UserLogin are non-empty.
    ''' </summary>
    Public Property Password() As String
        Get
            Return m_Password
        End Get

        Set(ByVal Value As String)
            m_Password = Value
        End Set
    End Property

    ''' <summary>
    ''' SetAddress and SetEvtAddress pick the scheme from PortType and EvtPortType, and this flag
    ''' takes no part in them.
    ''' </summary>
    Public Property IsSecure() As Boolean
        Get
            Return m_bIsSecure
        End Get
        Set(ByVal Value As Boolean)
            m_bIsSecure = Value
            'm_Port and m_PortType have to be set independently to m_IsSecure
        End Set
    End Property

    ''' <summary>
    ''' Each set raises OnHostNameChange, so all five proxies get a URL rebuilt from the current
    ''' host, Port and PortType, even when the value is unchanged.
    ''' </summary>
    Public Property Hostname() As String
        Get
            Return m_HostName
        End Get

        Set(ByVal Value As String)
            m_HostName = Value
            RaiseEvent OnHostNameChange(m_HostName)
        End Set
    End Property

    ''' <summary>
    ''' Kept as text because SetAddress matches "0" and "80" as strings. For example, "080" matches
    ''' neither and becomes ":080" in the URL.
    ''' </summary>
    Public Property Port() As String
        Get
            Return m_Port
        End Get

        Set(ByVal Value As String)
            m_Port = Value
            RaiseEvent OnPortChange(m_Port)
        End Set
    End Property

    ''' <summary>
    ''' Setting this while Port is "0" or "80" has no lasting effect, because the handlers call
    ''' SetAddress, which writes the type back to 1 or 0.
    ''' </summary>
    Public Property PortType() As Integer
        Get
            Return m_PortType
        End Get

        Set(ByVal Value As Integer)
            m_PortType = Value
            RaiseEvent OnPortTypeChange(m_PortType)
        End Set
    End Property

    ''' <summary>
    ''' Read by SetEvtAddress only when EventStartSubscribe builds a new channel, so a running
    ''' channel picks up a change only after it is stopped and started again.
    ''' </summary>
    Public Property EvtPort() As String
        Get
            Return m_EvtPort
        End Get

        Set(ByVal Value As String)
            m_EvtPort = Value
            RaiseEvent OnEvtPortChange(m_EvtPort)
        End Set
    End Property

    ''' <summary>
    ''' Applies the same scheme rule as PortType, but to the event URL only. Like EvtPort, it takes
    ''' effect at the next channel start.
    ''' </summary>
    Public Property EvtPortType() As Integer
        Get
            Return m_EvtPortType
        End Get

        Set(ByVal Value As Integer)
            m_EvtPortType = Value
            RaiseEvent OnEvtPortTypeChange(m_EvtPortType)
        End Set
    End Property

    ''' <summary>
    ''' A session set here from elsewhere is not trusted blindly: the next PhoneLogin checks it with
    ''' getDeviceStatus before skipping login.
    ''' </summary>
    Public Property SessionID() As String
        Get
            Return m_SessionID
        End Get
        Set(ByVal Value As String)
            m_SessionID = Value
        End Set
    End Property

    ''' <summary>
    ''' The messaging calls send this value; MessagingLogin fills it from a LOGGED answer, and
    ''' MessagingLogout empties it.
    ''' </summary>
    Public Property VMSessionID() As String
        Get
            Return m_VMSessionID
        End Get
        Set(ByVal Value As String)
            m_VMSessionID = Value
        End Set
    End Property

    ''' <summary>
    ''' Get session Login
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
    Public Function Login() As Boolean
        ' The Length tests in PhoneLogin need a non-Nothing string. PhoneLogin repeats this test
        ' on the field itself.
        If SessionID Is Nothing Then
            SessionID = ""
        End If

        ' The result is PhoneLogin's m_bIsPhoneServiceLogged: True for a session that passed the
        ' check or was just obtained, False otherwise.
        Return PhoneLogin()

    End Function

    Public Property TimeoutMs() As Integer
        Get
            ' Reads only the application proxy. The setter gives all five proxies the same value,
            ' so the getter reflects them all only when the timeout was set through this property.
            Return m_AppService.Timeout
        End Get
        Set(ByVal Value As Integer)
            m_AppService.Timeout = Value

            m_OxoService.Timeout = Value
            m_PhoneService.Timeout = Value
            m_MessagingService.Timeout = Value
            m_SupervisionService.Timeout = Value
            ' Not needed to set the timeout for eventing service given because its timeout is infinite.
        End Set
    End Property

    ''' <summary>
    ''' Get session Logout
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
    Public Function Logout() As Boolean
        ' The order matters. Stopping the channel first resets m_EventSubscribeID to -1 and clears
        ' both subscription flags, so PhoneUnSubscription and MessagingUnSubscription send nothing
        ' afterwards. PhoneLogout still calls unsubscribe directly.
        EventStopSubscribe()
        ' End MonitoringChangeEvent subscription.

        MessagingLogout()
        PhoneLogout()
    End Function

#Region "urls"

    '''<summary>
    ''' Allow to set the constructor url
    ''' </summary>
    ''' <returns>string</returns>
    ''' <remarks></remarks>
    Private Function SetAddress() As String
        Dim URL As String = String.Empty
        Dim port As String
        Select m_Port
            Case "0"
                port = String.Empty
                m_PortType = 1
            Case "80"
                port = String.Empty
                m_PortType = 0
            Case Else
                port = ":" & m_Port
        End Select

        Select m_PortType
            ' Type 0 is http. Every other value, including 2 or -1, falls to the https branch.
            Case 0
                URL = Http & _
                Hostname & port & FrameworkBaseAddress
            Case Else
                URL = Https & _
                Hostname & _
                port & FrameworkBaseAddress
        End Select

        ' Each of the five URL handlers calls this function, so one property change can log the
        ' URL up to five times.
        Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, "Using URL: " & URL)

        Return (URL)
    End Function

    ''' <summary>
    ''' Applies the same rules as SetAddress to EvtPort and EvtPortType with the same Hostname and
    ''' base path, so only the port and scheme can differ from the service URLs. Only
    ''' EventStartSubscribe calls it.
    ''' </summary>
    Private Function SetEvtAddress() As String
        Dim URL As String = String.Empty
        Dim port As String
        Select m_EvtPort
            Case "0"
                port = String.Empty
                m_EvtPortType = 1
            Case "80"
                port = String.Empty
                m_EvtPortType = 0
            Case Else
                port = ":" & m_EvtPort
        End Select

        Select m_EvtPortType
            Case 0
                URL = Http & _
                Hostname & port & FrameworkBaseAddress
            Case Else
                URL = Https & _
                Hostname & _
                port & FrameworkBaseAddress
        End Select

        Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, "Using Event URL: " & URL)

        Return (URL)
    End Function

#End Region

    ''' <summary>
    ''' The event channel. Because the field is WithEvents, each assignment rebinds the Handles
    ''' m_soapEvent handlers, and setting it to Nothing detaches them, so nothing is relayed once it
    ''' is cleared.
    ''' </summary>
    Private WithEvents m_soapEvent As OtsSoapEvent

#Region "EventStartSubscribe"
    ''' <summary>
    ''' Get session Subscribe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EventStartSubscribe()
        Try
            ' Runs only when there is neither an ID nor a channel object. Between sending the
            ' request and receiving the response the object exists but the ID is still -1, so a
            ' second call in that window does nothing.
            If m_EventSubscribeID = -1 AndAlso m_soapEvent Is Nothing Then
                ' Re-arms link-down handling that an earlier application stop disabled.
                m_EvtStopRequested = False

                m_soapEvent = New OtsSoapEvent
                m_soapEvent.DestUrl = SetEvtAddress() + "XmlApp"
                m_soapEvent.ProxySettings = m_ProxySettings

                ' Only sends the start request. The ID arrives later through
                ' OnStartSubscribeAppResponse. "OXOWebServices" is the same application name that
                ' the stop request, countSubscribersNumber and getUsersApp use.
                m_soapEvent.SendStartSubscribeAppMessage("OXOWebServices")
            End If
        Catch ex As Exception
            ' A failure after the channel object was created leaves m_soapEvent set, so later
            ' calls skip the start until EventStopSubscribe clears it.
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "StartSubscribeApp exception occur: " + ex.ToString())
        End Try
    End Sub
#End Region

#Region "EventStopSubscribe"
    ''' <summary>
    ''' Get session UnSubscribe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub EventStopSubscribe()
        ' True indicates that the UnSubribe was requested by the application (non spontaneous)
        m_EvtStopRequested = True

        ' LinkDownWaitProc reads the field, not the argument. Setting it True here means the end
        ' of the channel that this call brings is no link down, and one seen before it does not
        ' schedule a new subscription.
        EventStopSubscribe(m_EvtStopRequested)
    End Sub

    Private Sub EventStopSubscribe(ByVal StopRequest As Boolean)
        Try
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, _
                "EventStopSubscribe(bool) - start")
            ' The stop request goes out only when a channel exists and the server has given an ID;
            ' otherwise only the local cleanup in Finally runs.
            If (m_soapEvent IsNot Nothing) And (m_EventSubscribeID <> -1) Then
                Dim lInvoke As New AppService.StopSubscribeInvoke

                lInvoke.applicationId = "OXOWebServices"
                lInvoke.subscribeId = m_EventSubscribeID
                ' Sent through the application proxy rather than the channel object, so it uses
                ' the service URL and the timeout set through TimeoutMs.
                m_AppService.stopSubscribeApp(lInvoke)
            End If

        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "StopSubscribeApp exception occur: " + ex.ToString())
        Finally
            ' The cleanup runs whether or not the request succeeded. It leaves no channel, ID -1
            ' and both service flags False, so the next channel subscribes phone and messaging
            ' again.
            If m_soapEvent IsNot Nothing Then
                m_soapEvent.Dispose()
            End If
            m_soapEvent = Nothing
            m_EventSubscribeID = -1
            m_PhoneEventSubscriptionDone = False
            m_MessagingEventSubscriptionDone = False
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Handles the channel's start answer and uses only the ID from it. The ID is stored before
    ''' OnSubscription is raised because PhoneSubscription reads the field rather than its argument.
    ''' </summary>
    Private Sub OnStartSubscribeAppResponse(ByVal label As String, ByVal code As Integer, ByVal SubscribeID As Long) Handles m_soapEvent.OnStartSubscribeAppResponse
        m_EventSubscribeID = SubscribeID
        RaiseEvent OnSubscription(SubscribeID)
    End Sub

#Region "AppService Instanciation"
    Private m_AppService As AppService.XmlAppService

    Private Function InitializeAppService(ByVal proxySettings As ProxySettings) As Boolean
        ' reinstantiate the service to use the soap in place of the vb functions proxies
        m_AppService = CType(RetryProxy.CreateProxy(GetType(AppService.XmlAppService)), AppService.XmlAppService)
        ' The proxy setting is applied here; the Url stays unset until a host or port property is
        ' set.
        m_AppService.Proxy = proxySettings.Proxy

        ' Giving each service its own connection group keeps its HTTP connections apart from the
        ' other proxies' connections within the shared per-endpoint limit.
        m_AppService.ConnectionGroupName = "XmlAppService"

        ' Sets the no-subscription sentinel, which the constructor relies on this call to
        ' initialise.
        m_EventSubscribeID = -1
    End Function

    ''' <summary>
    ''' Each service has three handlers, for host, port and port-type changes. Each handler ignores
    ''' its argument and rebuilds the full URL from the current fields, so it does not matter which
    ''' property changed.
    ''' </summary>
    Private Sub _AppOnHostnameChange(ByVal _hostname As String) Handles m_InstanceOnMe.OnHostNameChange
        If Not m_AppService Is Nothing Then
            m_AppService.Url = SetAddress() + "XmlApp"
        End If
    End Sub

    Private Sub _AppOnPortChange(ByVal _port As String) Handles m_InstanceOnMe.OnPortChange
        If Not m_AppService Is Nothing Then
            m_AppService.Url = SetAddress() + "XmlApp"
        End If
    End Sub

    Private Sub _AppOnPortTypeChange(ByVal _type As Integer) Handles m_InstanceOnMe.OnPortTypeChange
        If Not m_AppService Is Nothing Then
            m_AppService.Url = SetAddress() + "XmlApp"
        End If
    End Sub

#End Region

#Region "XmlAppService_Methods"

    ''' <summary>
    ''' Needs no session, only the application proxy. Nothing is returned both when the proxy is
    ''' missing and when the call throws; the exception reaches only the log.
    ''' </summary>
    Public Function countSubscribersNumber() As AppService.SubscribersNumberResult
        Dim RetVal As AppService.SubscribersNumberResult = Nothing
        Try
            If Not m_AppService Is Nothing Then
                RetVal = m_AppService.countSubscribersNumber("OXOWebServices")
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "countSubscribersNumber exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Follows the countSubscribersNumber pattern with the same application name and likewise needs
    ''' no session.
    ''' </summary>
    Public Function getUsersApp() As AppService.GetUsersAppResult
        Dim RetVal As AppService.GetUsersAppResult = Nothing
        Try
            If Not m_AppService Is Nothing Then
                RetVal = m_AppService.getUsersApp("OXOWebServices")
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getUsersApp exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

#End Region

#Region "OxoService Instanciation"

    Private m_OxoService As OxoService.XmlOxoService

    ''' <summary>
    ''' Always creates a new proxy, while the phone and messaging initialisers keep an existing one.
    ''' </summary>
    Private Function InitializeOxoService(ByVal proxySettings As ProxySettings) As Boolean
        m_OxoService = CType(RetryProxy.CreateProxy(GetType(OxoService.XmlOxoService)), OxoService.XmlOxoService)
        m_OxoService.Proxy = proxySettings.Proxy
        m_OxoService.ConnectionGroupName = "XmlOxoService"
        ' Normalises a Nothing session; after the constructor's own assignment the session is
        ' already the empty string here.
        If m_SessionID Is Nothing Then
            m_SessionID = ""
        End If
    End Function

    ''' <summary>
    ''' Uses the same rebuild rule as the application handlers, with the XmlOxo service name.
    ''' </summary>
    Private Sub _OxoOnHostnameChange(ByVal _hostname As String) Handles m_InstanceOnMe.OnHostNameChange
        If Not m_OxoService Is Nothing Then
            m_OxoService.Url = SetAddress() + "XmlOxo"
        End If
    End Sub

    Private Sub _OxoOnPortChange(ByVal _port As String) Handles m_InstanceOnMe.OnPortChange
        If Not m_OxoService Is Nothing Then
            m_OxoService.Url = SetAddress() + "XmlOxo"
        End If
    End Sub

    Private Sub _OxoOnPortTypeChange(ByVal _type As Integer) Handles m_InstanceOnMe.OnPortTypeChange
        If Not m_OxoService Is Nothing Then
            m_OxoService.Url = SetAddress() + "XmlOxo"
        End If
    End Sub

#End Region

#Region "XmlOxoService_Methods"

    ''' <summary>
    ''' Uses the caller's session argument, not the SessionID property, and skips the call when that
    ''' argument is Nothing or empty.
    ''' </summary>
    Public Function getOXOGlobalProperties(ByVal sessionId As String) As OxoService.OXOGlobalPropertiesResult
        Dim RetVal As OxoService.OXOGlobalPropertiesResult = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso _
               (Not sessionId Is Nothing) AndAlso (sessionId.Length <> 0) Then

                RetVal = m_OxoService.getOXOGlobalProperties(sessionId)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getOXOGlobalProperties exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function getOXOTime(ByVal remoteTime As String) As OxoService.OXOTimeResult
        Dim RetVal As OxoService.OXOTimeResult = Nothing

        Try

            If Not (m_OxoService Is Nothing) AndAlso _
               (Not remoteTime Is Nothing) AndAlso (remoteTime.Length <> 0) Then

                ' CDate parses the text with the current culture. Text it cannot parse throws, the
                ' catch logs it and the function returns Nothing. Empty or Nothing text skips the
                ' call entirely.
                RetVal = m_OxoService.getOXOTime(CDate(remoteTime))
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getOXOTime exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Both the login name and the stored SessionID must be non-empty. The invoke is built here, so
    ''' callers never supply a session for this query.
    ''' </summary>
    Public Function getOXOUserProfile(ByVal loginName As String) As OxoService.OXOuserProfileResult
        Dim invoke As OxoService.getOXOuserProfileInvoke
        Dim RetVal As OxoService.OXOuserProfileResult = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso _
               (Not loginName Is Nothing) AndAlso (loginName.Length <> 0) AndAlso _
                (Not SessionID Is Nothing) AndAlso (SessionID.Length <> 0) Then

                invoke = New OxoService.getOXOuserProfileInvoke
                invoke.loginName = loginName
                invoke.sessionId = SessionID

                RetVal = m_OxoService.getOXOUserProfile(invoke)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getOXOUserProfile exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' The invoke is sent as given, with no session filled in, unlike setOXOUserProfile. The call
    ''' is skipped only for a missing proxy or a Nothing invoke.
    ''' </summary>
    Public Function setOXOGlobalProperties(ByVal invoke As OxoService.OXOGlobalPropertiesInvoke) As OxoService.AlcStatus
        Dim RetVal As OxoService.AlcStatus = Nothing

        Try
            ' Set properties is a operation on the web server, not allowed for those direct SPC level like the configurators.

            If Not (m_OxoService Is Nothing) AndAlso _
               Not invoke Is Nothing Then

                RetVal = m_OxoService.setOXOGlobalProperties(invoke)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "setOXOGlobalProperties exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function setOXOUserProfile(ByVal invoke As OxoService.setOXOUserProfileInvoke) As OxoService.AdminStatus
        Dim RetVal As OxoService.AdminStatus = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso _
                (Not invoke Is Nothing) Then
                ' A non-empty session in the caller's invoke wins. A Nothing or empty one is
                ' replaced by SessionID when that is non-empty, which changes the caller's object.
                ' For example, "" with SessionID "s1" is sent as "s1"; "" with SessionID "" is
                ' still sent as ""; Nothing with no session is not sent, and the result is
                ' Nothing.
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_OxoService.setOXOUserProfile(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "setOXOUserProfile exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

#End Region

#Region "PhoneService Instanciation"
    Private m_PhoneService As PhoneService.XmlPhoneService

    Private Function InitializePhoneService(ByVal proxySettings As ProxySettings) As Boolean
        ' Creates the proxy only once, so a second call would keep the existing object with its
        ' URL and timeout.
        If m_PhoneService Is Nothing Then
            m_PhoneService = CType(RetryProxy.CreateProxy(GetType(PhoneService.XmlPhoneService)), PhoneService.XmlPhoneService)
            m_PhoneService.Proxy = proxySettings.Proxy

            m_PhoneService.ConnectionGroupName = "XmlPhoneService"
        End If
    End Function

    ''' <summary>
    ''' Uses the same rebuild rule as the application handlers, with the XmlPhone service name.
    ''' </summary>
    Private Sub _PhoneOnHostnameChange(ByVal _hostname As String) Handles m_InstanceOnMe.OnHostNameChange
        If Not m_PhoneService Is Nothing Then
            m_PhoneService.Url = SetAddress() + "XmlPhone"
        End If
    End Sub

    Private Sub _PhoneOnPortChange(ByVal _port As String) Handles m_InstanceOnMe.OnPortChange
        If Not m_PhoneService Is Nothing Then
            m_PhoneService.Url = SetAddress() + "XmlPhone"
        End If
    End Sub

    Private Sub _PhoneOnPortTypeChange(ByVal _type As Integer) Handles m_InstanceOnMe.OnPortTypeChange
        If Not m_PhoneService Is Nothing Then
            m_PhoneService.Url = SetAddress() + "XmlPhone"
        End If
    End Sub

#End Region

#Region "XmlPhoneServices_Methods"
#Region "Phone Variables"
    ''' <summary>
    ''' Holds the result of the last PhoneLogin and is cleared by PhoneLogout.
    ''' </summary>
    Private m_bIsPhoneServiceLogged As Boolean = False
    ''' <summary>
    ''' True once the phone session is subscribed to the current application ID. EventStopSubscribe
    ''' and PhoneUnSubscription clear it, and PhoneSubscription sets it on code 0.
    ''' </summary>
    Private m_PhoneEventSubscriptionDone As Boolean = False
    ''' <summary>
    ''' The latest link-down wait registration. Each link down replaces it, and Terminate
    ''' unregisters only this one.
    ''' </summary>
    Private m_LinkDownTask As TaskInfo
    ''' <summary>
    ''' The auto-reset event that the restart wait in LinkDownWaitProc waits on. Unless it is
    ''' signalled, that wait lasts its full 30 seconds.
    ''' </summary>
    Private m_MonitoringStopTriggerEvt As New Threading.AutoResetEvent(False)
#End Region

#Region "Login"
    Private Function PhoneLogin() As Boolean
        Try
            ' Starts as False, so an exception raised before any branch sets the flag makes the
            ' function return False.
            m_bIsPhoneServiceLogged = False
            If Not m_PhoneService Is Nothing Then
                If m_SessionID Is Nothing Then
                    m_SessionID = ""
                End If

                ' An existing session is checked with a device-status query before login is
                ' skipped.
                If m_SessionID.Length <> 0 Then

                    Dim status As PhoneService.DeviceStatusResult = Nothing

                    status = m_PhoneService.getDeviceStatus(SessionID)
                    ' Code 55 marks an unknown session, which is dropped so the login below runs.
                    ' A Nothing result or status throws here and ends in the catch, returning
                    ' False.
                    If status.status.code = 55 Then   ' Unknow Session
                        Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, "getDeviceStatus using bad sessionID, try login again: " & status.status.label)
                        SessionID = ""
                        m_bIsPhoneServiceLogged = False
                    End If
                End If

                If m_SessionID.Length = 0 Then
                    Dim answer As PhoneService.AlcLogonResult
                    Dim param As New PhoneService.UserLogin
                    ' With UserLogin or Password Nothing, neither branch below runs and the result
                    ' stays False. With either one empty, the result is False too.
                    If (Not UserLogin Is Nothing) And (Not Password Is Nothing) Then
                        If (UserLogin.Length <> 0) And (Password.Length <> 0) Then
                            If SessionID.Length = 0 Then
                                param.loginName = UserLogin
                                param.password = Password
                                ' If login throws, the catch logs it and the function returns
                                ' False with the session still empty.
                                answer = m_PhoneService.login(param)
                                SessionID = answer.sessionId
                                ' Raised before the flag is set, so an exception from a handler
                                ' returns False even though SessionID now holds the new session.
                                ' The next PhoneLogin then checks that session instead of logging
                                ' in again.
                                RaiseEvent OnUserInformation(answer.lineNumber)
                            End If
                            m_bIsPhoneServiceLogged = True
                        Else
                            m_bIsPhoneServiceLogged = False
                        End If

                    End If
                Else
                    ' A session that survived the device-status check counts as logged in without
                    ' a new login.
                    m_bIsPhoneServiceLogged = True
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Login exception occur: " + ex.ToString())
        End Try
        Return (m_bIsPhoneServiceLogged)
    End Function
#End Region

#Region "Logout"
    Private Function PhoneLogout() As Boolean
        Try
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, "PhoneLogout - start")

            If Not m_PhoneService Is Nothing Then
                ' Cleared first, so a normal logout returns False. The value says whether the
                ' phone side is still logged in, not whether the logout succeeded.
                m_bIsPhoneServiceLogged = False
                ' Sent regardless of m_PhoneEventSubscriptionDone, so the server is asked to
                ' unsubscribe even when PhoneUnSubscription below finds nothing to do.
                m_PhoneService.unsubscribe(m_SessionID)
                m_PhoneService.logout(SessionID)
                ' real cleaning done is done in unsubscribe done Event.
                PhoneUnSubscription()
                m_PhoneService.Dispose()
            End If

        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Logout exception occur: " + ex.ToString())
        End Try
        Return (m_bIsPhoneServiceLogged)
    End Function
#End Region

#Region "Subscription"

    Private Sub PhoneSubscription(ByVal SubscribeID As Long) Handles m_InstanceOnMe.OnSubscription
        Dim Result As PhoneService.AlcStatus
        Dim param As New PhoneService.SubscribeInvoke

        Try
            ' A Nothing session skips everything, while an empty one triggers a login first.
            If (m_PhoneService IsNot Nothing) AndAlso (m_SessionID IsNot Nothing) Then
                If m_SessionID.Length = 0 Then
                    PhoneLogin()
                End If

                ' Uses the ID that OnStartSubscribeAppResponse stored just before raising this
                ' event. If the login left the session empty, nothing is sent.
                If (m_EventSubscribeID <> -1) And (m_SessionID.Length <> 0) Then
                    param.sessionId = m_SessionID
                    param.subscribeId = m_EventSubscribeID

                    Result = m_PhoneService.subscribe(param)
                    ' Codes other than 0 and 55 leave the flag False and raise nothing.
                    Select Case Result.code
                        Case 0
                            m_PhoneEventSubscriptionDone = True
                            RaiseEvent PhoneEventSubscribed()
                        ' On code 55, raising OnSubscription again re-enters this handler, which
                        ' logs in afresh and subscribes again. This repeats for each 55 answer and
                        ' stops once a login leaves the session empty.
                        Case 55
                            ' To Avoid this Session to be re-use
                            m_SessionID = ""
                            RaiseEvent OnSubscription(SubscribeID)
                    End Select
                End If
            End If
        Catch Webex As System.Net.WebException
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Phone Events Subscription Web exception occured, forcing link down: " + Webex.ToString())
            OnSoapEventLinkDown()
        Catch ex As Exception
            ' Failures other than WebException are only logged. They leave the flag False and
            ' schedule no restart.
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Phone Events Subscription exception occur: " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Get Phone events subscription
    ''' </summary>
    ''' <returns>True or False</returns>
    ''' <remarks></remarks>
    Public Function PhoneEventSubscription() As Boolean
        Dim bRetVal As Boolean = False
        ' Only starts the application channel. The phone subscribe follows asynchronously from the
        ' channel's response, and PhoneEventSubscribed reports its success.
        If m_EventSubscribeID = -1 Then
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Daal, "Phone EventSubscription")
            EventStartSubscribe()
        End If
        ' True is returned whether or not a channel was started and whether or not the later
        ' subscribe succeeds.
        bRetVal = True
        Return (bRetVal)
    End Function

#End Region

#Region "UnSubscription"
    ' 11.4.5	unsubscribe
    ''' <summary>
    ''' Get session UnSubscribe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PhoneUnSubscription() Handles m_InstanceOnMe.OnUnSubscription
        Try
            If m_PhoneService IsNot Nothing AndAlso (m_SessionID IsNot Nothing) Then
                ' Needs an ID, a non-empty session and a completed subscription. After
                ' EventStopSubscribe the ID is -1 and the flag is False, so nothing is sent then.
                If (m_EventSubscribeID <> -1) And (m_SessionID.Length <> 0) _
                And m_PhoneEventSubscriptionDone Then
                    m_PhoneService.unsubscribe(m_SessionID)
                    m_PhoneEventSubscriptionDone = False
                    RaiseEvent PhoneEventUnSubscribed()
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Phone Events UnSubscription exception occur: " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Get Phone events un-subscription
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PhoneEventUnSubscription() As Boolean
        Dim bRetVal As Boolean = False
        ' EventStopSubscribe clears m_PhoneEventSubscriptionDone in its Finally. After it, the
        ' PhoneUnSubscription call below sends nothing and the result is True. The stop of a running
        ' channel is reported here, as the end of that channel is no link down.
        If m_EventSubscribeID <> -1 Then
            EventStopSubscribe()
            OnMonitoringStop()
        End If
        PhoneUnSubscription()
        ' The result reflects only the local flag and does not report whether any server call
        ' succeeded.
        If m_PhoneEventSubscriptionDone = False Then
            bRetVal = True
        End If
        Return (bRetVal)
    End Function
#End Region

#Region "LinkDown"
    ''' <summary>
    ''' Also called from PhoneSubscription when a subscribe request fails with a WebException, so a
    ''' network failure there goes through the same stop-and-retry path. The end of a channel that
    ''' the application is stopping is no link down: PhoneEventUnSubscription reports that stop.
    ''' </summary>
    Sub OnSoapEventLinkDown() Handles m_soapEvent.OnSoapEventLinkDown
        If m_EvtStopRequested Then Exit Sub

        ' A new task is made for each link down and replaces the previous reference.
        m_LinkDownTask = New TaskInfo()
        m_LinkDownTask.service = Me
        ' A zero timeout with executeOnlyOnce True queues LinkDownWaitProc once on a pool thread
        ' almost immediately, so the stop and restart work runs off the thread that reported the
        ' link down.
        m_LinkDownTask.Handle = Threading.ThreadPool.RegisterWaitForSingleObject(m_SoapEventLinkDownTriggerEvt, _
                                AddressOf LinkDownWaitProc, m_LinkDownTask, 0, True)

    End Sub

    Public Shared Sub LinkDownWaitProc(ByVal task As Object, ByVal timedOut As Boolean)
        Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, _
            "Begin sub XmlServices::LinkDownWaitProc")

        ' The state is the TaskInfo built by OnSoapEventLinkDown. The timedOut argument is not
        ' used.
        Dim linkDownTask As TaskInfo = CType(task, TaskInfo)
        If Not (linkDownTask Is Nothing) AndAlso Not (linkDownTask.service Is Nothing) Then
            ' We want to stopSubscribe on the AppService but we dont want to sync this call on 'Me' lock, so bypass is needed.
            linkDownTask.service.EventStopSubscribe(False)
            ' Subscribers receive MonitoringStop before any restart is scheduled.
            linkDownTask.service.OnMonitoringStop()
            ' We are spontaneously down, so we restart a subscription, ie register to an other wait handle

            If Not linkDownTask.service.m_EvtStopRequested Then
                Dim newTask As New TaskInfo()
                newTask.service = linkDownTask.service
                ' Waits up to 30000 ms, that is 30 seconds, and then WaitProc restarts the
                ' channel. The state passed is the link-down task, which refers to the same
                ' service.
                newTask.Handle = Threading.ThreadPool.RegisterWaitForSingleObject(linkDownTask.service.m_MonitoringStopTriggerEvt, _
                                                                                  AddressOf WaitProc, linkDownTask, 30000, True)
            End If
            ' EventStartSubscribe starts a channel only while this field is Nothing, so the field
            ' is left cleared here.
            If linkDownTask.service.m_soapEvent IsNot Nothing Then
                linkDownTask.service.m_soapEvent.Dispose()
                ' To avoid to hanged the close
                linkDownTask.service.m_soapEvent = Nothing
            End If
        End If

        Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, _
            "End sub XmlServices::LinkDownWaitProc")
    End Sub

#End Region

#Region "MonitoringStop"
    ''' <summary>
    ''' Lets the Shared LinkDownWaitProc raise MonitoringStop, because RaiseEvent can only raise an
    ''' event of the current instance.
    ''' </summary>
    Private Sub OnMonitoringStop()
        RaiseEvent MonitoringStop()
    End Sub
#End Region

#Region "Wait Procedure"
    ''' <summary>
    ''' Runs when the restart wait ends. EventStartSubscribe creates a channel only if no ID and no
    ''' channel exist, so a restart the application has already made is not duplicated. The task's
    ''' wait handle is then unregistered.
    ''' </summary>
    Public Shared Sub WaitProc(ByVal task As Object, ByVal timedOut As Boolean)
        Dim linkDownTask As TaskInfo = CType(task, TaskInfo)
        If Not (linkDownTask Is Nothing) AndAlso Not (linkDownTask.service Is Nothing) Then
            linkDownTask.service.EventStartSubscribe()

            linkDownTask.Handle.Unregister(Nothing)
        End If
    End Sub
#End Region

#Region "SetAdvancedServices"
    ''' <summary>
    ''' Like the other single-session calls here, this requires SessionID to be non-Nothing but
    ''' passes an empty session to the server unchanged. Errors are only logged, since the Sub
    ''' returns no result.
    ''' </summary>
    Public Sub setDoNotDisturbState(ByVal pDoNotDisturbActivated As Boolean)
        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                m_PhoneService.setDoNotDisturbState(SessionID, pDoNotDisturbActivated)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "setDoNotDisturbState exception occur: " + ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Fills a Nothing or empty sessionId in the caller's object from a non-empty SessionID,
    ''' following the same rule as setOXOUserProfile.
    ''' </summary>
    Public Sub setForwardState(ByVal pForwardState As PhoneService.AlcForwardState)
        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (pForwardState Is Nothing) Then
                If pForwardState.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        pForwardState.sessionId = SessionID
                    End If
                ElseIf pForwardState.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        pForwardState.sessionId = SessionID
                    End If
                End If
            End If
            ' This test runs even when the guard above failed. A Nothing argument or a missing
            ' proxy makes it throw, and the catch logs that.
            If pForwardState.sessionId IsNot Nothing Then
                m_PhoneService.setForwardState(pForwardState)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "setForwardState exception occur: " + ex.ToString())
        End Try
    End Sub

#End Region

#Region "XmlPhoneService"
    ''' <summary>
    ''' Sends SessionID as it stands. The result is Nothing when the proxy or the session is
    ''' Nothing, or when the call throws.
    ''' </summary>
    Public Function activateDoNotDisturb() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.activateDoNotDisturb(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "activateDoNotDisturb exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the setOXOUserProfile session fill rule to the caller's invoke before sending it. A
    ''' Nothing result also covers a skipped call.
    ''' </summary>
    Public Function activateDynamicRouting(ByVal invoke As PhoneService.ActivateDynamicRoutingInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.activateDynamicRouting(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "activateDynamicRouting exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Uses the same fill rule. For example, an invoke whose sessionId is Nothing while SessionID
    ''' is "s1" goes out carrying "s1".
    ''' </summary>
    Public Function activateForward(ByVal invoke As PhoneService.SetForwardInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.activateForward(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "activateForward exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Needs only a non-Nothing SessionID. The session is the sole argument, so the state is chosen
    ''' on the server side.
    ''' </summary>
    Public Function activatePersonalAttendant() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.activatePersonalAttendant(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "activatePersonalAttendant exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same guard and error handling as activateDoNotDisturb; a Nothing result also covers a
    ''' skipped call.
    ''' </summary>
    Public Function cancelDoNotDisturb() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.cancelDoNotDisturb(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "cancelDoNotDisturb exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern as cancelDoNotDisturb. An empty session is sent unchanged rather
    ''' than skipped.
    ''' </summary>
    Public Function cancelDynamicRouting() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.cancelDynamicRouting(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "cancelDynamicRouting exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern. An exception is logged, and the caller gets Nothing.
    ''' </summary>
    Public Function cancelForward() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.cancelForward(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "cancelForward exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern; a Nothing result also covers a skipped call.
    ''' </summary>
    Public Function cancelPersonalAttendant() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.cancelPersonalAttendant(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "cancelPersonalAttendant exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's password invoke. Only the sessionId field is touched
    ''' here; the other fields go out as the caller set them.
    ''' </summary>
    Public Function changePassword(ByVal invoke As PhoneService.ChangePassword) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.changePassword(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "changePassword exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Reads state for the current SessionID; Nothing when the session is Nothing or the call
    ''' fails.
    ''' </summary>
    Public Function getDynamicRouting() As PhoneService.DynamicRoutingResult
        Dim RetVal As PhoneService.DynamicRoutingResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getDynamicRouting(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getDynamicRouting exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern. The count comes from the server's result object, which is returned
    ''' unchanged.
    ''' </summary>
    Public Function getNbUnansweredCall() As PhoneService.NbUCallResult
        Dim RetVal As PhoneService.NbUCallResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getNbUnansweredCall(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getNbUnansweredCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern for the nomadic state of the current session.
    ''' </summary>
    Public Function getNomadicState() As PhoneService.NomadicStateResult
        Dim RetVal As PhoneService.NomadicStateResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getNomadicState(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getNomadicState exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern; Nothing on a missing proxy, a Nothing session or an exception.
    ''' </summary>
    Public Function getPersonalAttendant() As PhoneService.PersonalAttendantResult
        Dim RetVal As PhoneService.PersonalAttendantResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getPersonalAttendant(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getPersonalAttendant exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern. The capabilities object is passed straight back to the caller.
    ''' </summary>
    Public Function getPhoneSetProgrammingCapabilities() As PhoneService.AlcPhoneSetProgrammingCapabilities
        Dim RetVal As PhoneService.AlcPhoneSetProgrammingCapabilities = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getPhoneSetProgrammingCapabilities(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getPhoneSetProgrammingCapabilities exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern; the result is returned without further processing.
    ''' </summary>
    Public Function getSDK() As PhoneService.SDKResult
        Dim RetVal As PhoneService.SDKResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getSDK(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getSDK exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern. An empty session is still sent to the server.
    ''' </summary>
    Public Function getStaticState() As PhoneService.AlcStaticState
        Dim RetVal As PhoneService.AlcStaticState = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getStaticState(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getStaticState exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's nomad login invoke. Note that this request is separate
    ''' from PhoneLogin and does not change SessionID.
    ''' </summary>
    Public Function nomadLogin(ByVal invoke As PhoneService.NomadLogin) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso Not invoke Is Nothing Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.nomadLogin(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "nomadLogin exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Sends only SessionID and does not touch the phone session fields.
    ''' </summary>
    Public Function nomadLogout() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.nomadLogout(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "nomadLogout exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's invoke before sending it.
    ''' </summary>
    Public Function setPersonalAttendant(ByVal invoke As PhoneService.SetPersonalAttendant) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_OxoService Is Nothing) AndAlso Not invoke Is Nothing Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.setPersonalAttendant(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "setPersonalAttendant exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

#End Region

#End Region

#Region " XmlPhoneService_Methods"

    ''' <summary>
    ''' Applies the fill rule. For example, an invoke carrying its own "s2" keeps "s2" even when
    ''' SessionID is "s1".
    ''' </summary>
    Public Function blindTransferCurrentCall(ByVal invoke As PhoneService.BlindTransferCurrentCall) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.blindTransferCurrentCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "blindTransferCurrentCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same fill rule; the call is skipped for a Nothing invoke or a missing proxy.
    ''' </summary>
    Public Function clearCall(ByVal invoke As PhoneService.ClearCallInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.clearCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "clearCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Single-session call with no other arguments, so the server decides which call is current.
    ''' </summary>
    Public Function clearCurrentCall() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.clearCurrentCall(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "clearCurrentCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's conference invoke.
    ''' </summary>
    Public Function conferenceCall(ByVal invoke As PhoneService.ConferenceCallInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.conferenceCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "conferenceCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Single-session form of conferenceCall: only SessionID is sent.
    ''' </summary>
    Public Function conferenceCurrentCall() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.conferenceCurrentCall(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "conferenceCurrentCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule; a Nothing sessionId with no stored session means no request and a
    ''' Nothing result.
    ''' </summary>
    Public Function deflectCall(ByVal invoke As PhoneService.DeflectCall) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.deflectCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deflectCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern for the current session's capabilities.
    ''' </summary>
    Public Function getCallCapabilities() As PhoneService.CallCapabilitiesResult
        Dim RetVal As PhoneService.CallCapabilitiesResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getCallCapabilities(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getCallCapabilities exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's query invoke, then returns the server's result as is.
    ''' </summary>
    Public Function getCallInfo(ByVal invoke As PhoneService.GetCallInfo) As PhoneService.CallInfoResult
        Dim RetVal As PhoneService.CallInfoResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.getCallInfo(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getCallInfo exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern; Nothing can mean no proxy, a Nothing session or an exception.
    ''' </summary>
    Public Function getCallState() As PhoneService.AlcCallState
        Dim RetVal As PhoneService.AlcCallState = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getCallState(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getCallState exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern for the current call's capabilities.
    ''' </summary>
    Public Function getCurrentCallCapabilities() As PhoneService.CurrentCallCapabilitiesResult
        Dim RetVal As PhoneService.CurrentCallCapabilitiesResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then

                RetVal = m_PhoneService.getCurrentCallCapabilities(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getCurrentCallCapabilities exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Public form of the status query that PhoneLogin uses to validate a session. Here the code 55
    ''' answer is returned to the caller and not acted on.
    ''' </summary>
    Public Function getDeviceStatus() As PhoneService.DeviceStatusResult
        Dim RetVal As PhoneService.DeviceStatusResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getDeviceStatus(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getDeviceStatus exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern for the phone's capabilities.
    ''' </summary>
    Public Function getPhoneCapabilities() As PhoneService.AlcPhoneCapabilities
        Dim RetVal As PhoneService.AlcPhoneCapabilities = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getPhoneCapabilities(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getPhoneCapabilities exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern for the telephony capabilities.
    ''' </summary>
    Public Function getTelephonyCapabilities() As PhoneService.AlcTelephonyCapabilities
        Dim RetVal As PhoneService.AlcTelephonyCapabilities = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then

                RetVal = m_PhoneService.getTelephonyCapabilities(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getTelephonyCapabilities exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Single-session call; an empty session is sent rather than skipped.
    ''' </summary>
    Public Function groupPickup() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.groupPickup(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "groupPickup exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern. Failures reach only the log.
    ''' </summary>
    Public Function invokeCallBackDuringCall() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.invokeCallBackDuringCall(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "invokeCallBackDuringCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern; a Nothing result also covers a skipped call.
    ''' </summary>
    Public Function invokeIntrudeDuringCall() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.invokeIntrudeDuringCall(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "invokeIntrudeDuringCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's dial invoke. A Nothing invoke returns Nothing without
    ''' logging.
    ''' </summary>
    Public Function makeCall(ByVal invoke As PhoneService.MakeCallInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.makeCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "makeCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's pickup invoke.
    ''' </summary>
    Public Function pickupCall(ByVal invoke As PhoneService.PickupCall) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.pickupCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "pickupCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule. Only the session is filled in; the other invoke fields are sent as
    ''' the caller set them.
    ''' </summary>
    Public Function sendDTMF(ByVal invoke As PhoneService.SendDTMF) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.sendDTMF(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "sendDTMF exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's take invoke.
    ''' </summary>
    Public Function takeCall(ByVal invoke As PhoneService.TakeCallInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.takeCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "takeCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Single-session form of takeCall.
    ''' </summary>
    Public Function takeCurrentCall() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.takeCurrentCall(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "takeCurrentCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's transfer invoke.
    ''' </summary>
    Public Function transferCall(ByVal invoke As PhoneService.TransferCallInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.transferCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "transferCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Sends SessionID together with the caller's toVM flag unchanged.
    ''' </summary>
    Public Function transferCurrentCall(ByVal toVM As Boolean) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.transferCurrentCall(SessionID, toVM)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "transferCurrentCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's hold invoke.
    ''' </summary>
    Public Function holdCall(ByVal invoke As PhoneService.HoldCallInvoke) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.holdCall(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "holdCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Single-session form of holdCall.
    ''' </summary>
    Public Function holdCurrentCall() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.holdCurrentCall(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "holdCurrentCall exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule before the create request.
    ''' </summary>
    Public Function createSDK(ByVal invoke As PhoneService.CreateSDK) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.createSDK(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "createSDK exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule before the delete request.
    ''' </summary>
    Public Function deleteSDK(ByVal invoke As PhoneService.DeleteSDK) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.deleteSDK(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deleteSDK exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule before the modify request.
    ''' </summary>
    Public Function modifySDK(ByVal invoke As PhoneService.SetSDK) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.modifySDK(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "modifySDK exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's phone book query; a Nothing result also covers a
    ''' skipped call.
    ''' </summary>
    Public Function getPhoneBook(ByVal invoke As PhoneService.GetPhoneBookInvoke) As PhoneService.PhoneBookResult
        Dim RetVal As PhoneService.PhoneBookResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.getPhoneBook(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deleteCallLog exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Single-session call that takes no invoke.
    ''' </summary>
    Public Function deleteAllCallLog() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.deleteAllCallLog(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deleteAllCallLog exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's delete invoke.
    ''' </summary>
    Public Function deleteCallLog(ByVal invoke As PhoneService.DeleteCallLog) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.deleteCallLog(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deleteCallLog exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's query; the result object is returned unchanged.
    ''' </summary>
    Public Function getCallLog(ByVal invoke As PhoneService.GetCallLogInvoke) As PhoneService.CallLogResult
        Dim RetVal As PhoneService.CallLogResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.getCallLog(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deleteCallLog exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's modify invoke.
    ''' </summary>
    Public Function modifyCallLog(ByVal invoke As PhoneService.ModifyCallLog) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.modifyCallLog(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "modifyCallLog exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Applies the fill rule to the caller's notify invoke.
    ''' </summary>
    Public Function notifyCallLog(ByVal invoke As PhoneService.NotifyCallLog) As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (invoke Is Nothing) Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_PhoneService.notifyCallLog(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "notifyCallLog exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' The recording calls from here on share the single-session guard: SessionID must be
    ''' non-Nothing, and an empty one is sent unchanged.
    ''' </summary>
    Public Function startRecord() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.startRecord(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "startRecord exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern as startRecord.
    ''' </summary>
    Public Function stopRecord() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.stopRecord(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "stopRecord exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern as startRecord.
    ''' </summary>
    Public Function pauseRecord() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.pauseRecord(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "pauseRecord exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern as startRecord.
    ''' </summary>
    Public Function continueRecord() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.continueRecord(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "continueRecord exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same single-session pattern as startRecord.
    ''' </summary>
    Public Function cancelRecord() As PhoneService.AlcStatus
        Dim RetVal As PhoneService.AlcStatus = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.cancelRecord(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "cancelRecord exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern; the record state is returned as the server sends it.
    ''' </summary>
    Public Function getRecordState() As PhoneService.RecordStateResult
        Dim RetVal As PhoneService.RecordStateResult = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getRecordState(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getRecordState exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Same read pattern for the recording capabilities.
    ''' </summary>
    Public Function getCallRecordCapabilities() As PhoneService.AlcCallRecordCapabilities
        Dim RetVal As PhoneService.AlcCallRecordCapabilities = Nothing

        Try
            If Not (m_PhoneService Is Nothing) AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_PhoneService.getCallRecordCapabilities(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getCallRecordCapabilities exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

#End Region

#Region "XmlPhoneServices events"

    ''' <summary>
    ''' The channel handlers below each re-raise one channel notification as a public event with the
    ''' same argument. They run on whichever thread the channel raises on, and they fire only while
    ''' m_soapEvent holds a channel.
    ''' </summary>
    Public Sub _OnCallChange(ByVal EvtcallChangedState As ValtaZa.PhoneService.callChangedEvent) Handles m_soapEvent.OnCallChangedState
        RaiseEvent OnCallChange(EvtcallChangedState)
    End Sub

    ''' <summary>
    ''' Relays call state notifications unchanged.
    ''' </summary>
    Public Sub _OnCallState(ByVal EvtcallState As ValtaZa.PhoneService.CallEvent) Handles m_soapEvent.OnCallState
        RaiseEvent OnCallState(EvtcallState)
    End Sub

    ''' <summary>
    ''' Relays nomadic state notifications unchanged.
    ''' </summary>
    Public Sub _OnNomadeState(ByVal EvtNomadeState As ValtaZa.PhoneService.NomadeStateEvent) Handles m_soapEvent.OnNomadeState
        RaiseEvent OnNomadeState(EvtNomadeState)
    End Sub

    ''' <summary>
    ''' Relays personal attendant notifications unchanged.
    ''' </summary>
    Public Sub _OnPersonalAttendantState(ByVal EvtPersonalAttendantState As ValtaZa.PhoneService.PersonalAttendantStateEvent) Handles m_soapEvent.OnPersonalAttendantState
        RaiseEvent OnPersonalAttendantState(EvtPersonalAttendantState)
    End Sub

    ''' <summary>
    ''' Relays the first form of the static state notification.
    ''' </summary>
    Public Sub _OnPhoneStaticState(ByVal EvtStaticState As ValtaZa.PhoneService.PhoneStaticStateEvent) Handles m_soapEvent.OnPhoneStaticState
        RaiseEvent OnPhoneStaticState(EvtStaticState)
    End Sub

    ''' <summary>
    ''' Relays the second form of the static state notification, which has its own public event.
    ''' </summary>
    Public Sub _OnPhoneStaticState2(ByVal EvtStaticState2 As ValtaZa.PhoneService.PhoneStaticStateEvent2) Handles m_soapEvent.OnPhoneStaticState2
        RaiseEvent OnPhoneStaticState2(EvtStaticState2)
    End Sub

    ''' <summary>
    ''' Relays unanswered call notifications unchanged.
    ''' </summary>
    Public Sub _OnUnanswdCallNotif(ByVal EvtUnanswerCallNotif As ValtaZa.PhoneService.UnansweredCallEvent) Handles m_soapEvent.OnUnanswdCallNotif
        RaiseEvent OnUnanswdCallNotif(EvtUnanswerCallNotif)
    End Sub

#End Region

#Region "XmlMessagingService"

#Region "XmlMessagingService Instanciation"

#Region "XmlMessagingService Variables"
    Private m_MessagingService As MessagingService.XmlMessagingService

#End Region

#Region "XmlMessagingService register"
    Private Function InitializeMessagingService(ByVal proxySettings As ProxySettings) As Boolean
        ' Creates the proxy only once, like the phone initialiser.
        If m_MessagingService Is Nothing Then
            m_MessagingService = CType(RetryProxy.CreateProxy(GetType(MessagingService.XmlMessagingService)), MessagingService.XmlMessagingService)
            m_MessagingService.Proxy = proxySettings.Proxy

            m_MessagingService.ConnectionGroupName = "XmlMessagingService"
        End If
    End Function

#End Region

#Region "Set HostName and Port"

    ''' <summary>
    ''' Uses the same rebuild rule as the other services, with the XmlMessaging service name.
    ''' </summary>
    Private Sub _MessagingOnHostnameChange(ByVal _hostname As String) Handles m_InstanceOnMe.OnHostNameChange
        If Not m_MessagingService Is Nothing Then
            m_MessagingService.Url = SetAddress() + "XmlMessaging"
        End If
    End Sub

    Private Sub _MessagingOnPortChange(ByVal _port As String) Handles m_InstanceOnMe.OnPortChange
        If Not m_MessagingService Is Nothing Then
            m_MessagingService.Url = SetAddress() + "XmlMessaging"
        End If
    End Sub

    Private Sub _MessagingOnPortTypeChange(ByVal _type As Integer) Handles m_InstanceOnMe.OnPortTypeChange
        If Not m_MessagingService Is Nothing Then
            m_MessagingService.Url = SetAddress() + "XmlMessaging"
        End If
    End Sub

#End Region

#End Region

#Region " XmlMessagingService Session"

#Region "Variables"
    ''' <summary>
    ''' True after a LOGGED answer or whenever a VM session already exists; MessagingLogout clears
    ''' it.
    ''' </summary>
    Private m_bIsMessagingServiceLogged As Boolean = False
    ''' <summary>
    ''' The credentials from the last login attempt, kept so MessagingSubscription can log in again
    ''' after the server drops the VM session.
    ''' </summary>
    Private m_VMPassword As String = ""
    Private m_VMNumber As String = ""
    ''' <summary>
    ''' True once the VM session is subscribed to the current application ID. EventStopSubscribe and
    ''' MessagingUnSubscription clear it.
    ''' </summary>
    Private m_MessagingEventSubscriptionDone As Boolean = False

#End Region

#Region "login"
    '''<summary>
    ''' Allow to login to the Xml server.
    '''</summary>
    '''<param name="VMPassword"></param>
    '''<param name="VMNumber"></param>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Function MessagingLogin(ByVal VMPassword As String, ByVal VMNumber As String) As Boolean
        If (m_MessagingService IsNot Nothing) Then

            If (m_VMSessionID Is Nothing) Then
                m_VMSessionID = ""
            End If

            ' The event channel is started only for the user's own mailbox, that is when VMNumber
            ' equals UserLogin, and only while messaging is not yet logged in. The start is
            ' asynchronous, and the ID arrives later through OnStartSubscribeAppResponse.
            If Not m_bIsMessagingServiceLogged AndAlso VMNumber = UserLogin Then
                Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, "Messaging EventSubscription")

                EventStartSubscribe()
            End If

            ' An existing VM session is accepted without a server check, unlike the phone side,
            ' and the password and number arguments are then ignored.
            If m_VMSessionID.Length = 0 Then
                Try
                    Dim answer As MessagingService.AlcSessionResult = m_MessagingService.login(VMPassword, VMNumber)
                    ' Stored even when the answer is not LOGGED, so a later re-login retries these
                    ' values.
                    m_VMPassword = VMPassword
                    m_VMNumber = VMNumber

                    ' Any other state leaves the session empty and the result False.
                    If answer.state = MessagingService.IMState.LOGGED Then
                        VMSessionID = answer.sessionId
                        m_bIsMessagingServiceLogged = True
                    End If

                    ' MessagingSubscription checks m_EventSubscribeID itself and sends nothing
                    ' while no application subscription has an ID yet. It is called only for a
                    ' LOGGED answer, since without a session it would log in again.
                    If answer.state = MessagingService.IMState.LOGGED AndAlso Not m_MessagingEventSubscriptionDone Then
                        MessagingSubscription(VMSessionID)
                    End If

                Catch ex As Exception
                    Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Messaging Login exception occur: " + ex.ToString())
                End Try
            Else
                m_bIsMessagingServiceLogged = True
            End If
        End If

        ' Assigning to the function name sets the value that End Function returns.
        MessagingLogin = m_bIsMessagingServiceLogged
    End Function
#End Region

#Region "logout"
    '''<summary>
    ''' Allow to logout to the Soap server.
    '''</summary>
    '''<returns></returns>
    '''<remarks></remarks>
    Public Function MessagingLogout() As Boolean
        Try
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Debug, Category.Init, "MessageingLogout - start")

            If Not (m_MessagingService Is Nothing) Then
                ' Cleared before any call, so the result is False whenever the proxy exists. With
                ' no VM session, nothing is sent.
                m_bIsMessagingServiceLogged = False
                If (VMSessionID IsNot Nothing) AndAlso (VMSessionID.Length <> 0) Then
                    ' The unsubscribe comes before logout because it needs the session. When
                    ' called from Logout it sends nothing, since the ID is already -1.
                    MessagingUnSubscription()
                    m_MessagingService.logout(VMSessionID)
                    ' Emptied so that the next MessagingLogin logs in instead of reusing the
                    ' session.
                    VMSessionID = String.Empty
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Logout exception occur: " + ex.ToString())
            ' The session is cleared even when logout fails, so the next MessagingLogin starts a
            ' new one.
            VMSessionID = String.Empty
        End Try

        MessagingLogout = m_bIsMessagingServiceLogged
    End Function
#End Region

#Region "Subscription"

    ''' <summary>
    ''' The parameter is only passed along on a retry; the session actually sent is the field
    ''' m_VMSessionID.
    ''' </summary>
    Private Sub MessagingSubscription(ByVal voiceMailSessionId As String)

        Dim Result As MessagingService.AlcStatus
        Dim param As New MessagingService.SubscribeInvoke
        Try
            If (m_MessagingService IsNot Nothing) AndAlso (m_VMSessionID IsNot Nothing) Then
                ' An empty session means a fresh login with the stored number and password.
                If m_VMSessionID.Length = 0 Then
                    MessagingLogin(m_VMPassword, m_VMNumber)
                End If

                ' For example, ID 12 and session "v1" send subscribeId 12 with sessionId "v1";
                ' with ID -1 nothing is sent.
                If (m_EventSubscribeID <> -1) And (m_VMSessionID.Length <> 0) Then
                    param.sessionId = m_VMSessionID
                    param.subscribeId = m_EventSubscribeID

                    Result = m_MessagingService.subscribe(param)
                    ' Codes other than 0 and 55 leave the flag False.
                    Select Case Result.code
                        Case 0
                            m_MessagingEventSubscriptionDone = True
                        ' Code 55 drops the VM session. The recursive call then logs in again
                        ' through MessagingLogin with the stored number and password.
                        ' MessagingLogin may itself call back here when that login answers
                        ' LOGGED, because m_MessagingEventSubscriptionDone is still False.
                        Case 55
                            ' To Avoid this Session to be re-use
                            m_VMSessionID = ""
                            MessagingSubscription(voiceMailSessionId)
                    End Select
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Messaging Events Subscription exception occur: " + ex.ToString())
        End Try
    End Sub
#End Region

#Region "UnSubscription"
    ' 11.4.5	unsubscribe
    ''' <summary>
    ''' Get session UnSubscribe
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub MessagingUnSubscription() Handles m_InstanceOnMe.OnUnSubscription
        Try
            If (m_MessagingService IsNot Nothing) AndAlso (m_VMSessionID IsNot Nothing) Then
                ' Needs an ID, a non-empty VM session and a completed subscription. The flag is
                ' cleared only after the server call returns without throwing.
                If (m_EventSubscribeID <> -1) And (m_VMSessionID.Length <> 0) And _
                          m_MessagingEventSubscriptionDone Then

                    m_MessagingService.unsubscribe(m_VMSessionID)

                    m_MessagingEventSubscriptionDone = False
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Messaging Events UnSubscription exception occur: " + ex.ToString())
        End Try

    End Sub

#End Region

#End Region

#Region "XmlMessagingService Functions"

    Public Function append() As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            ' Most messaging calls need a non-empty VM session. An empty or Nothing one skips the
            ' call and yields Nothing.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.append(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "append exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function cancel() As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            ' Same non-empty session guard as append.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.cancel(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "append exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function forward(ByVal pPhoneNumber As String, ByVal pMessageId As String) As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            ' Sends the caller's number and message ID together with the VM session.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.forward(VMSessionID, pPhoneNumber, pMessageId)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "forward exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    Public Function forwardNoHeader(ByVal pMessageId As String, ByVal pDestinations() As MessagingService.IMDestination, ByVal pHeaders As MessagingService.IMSendHeaders) As MessagingService.IMForwardNoHeaderResult
        Dim RetVal As MessagingService.IMForwardNoHeaderResult = Nothing

        Try
            ' The caller's destinations and headers are passed through unchecked.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.forwardNoHeader(VMSessionID, pMessageId, pDestinations, pHeaders)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "forwardNoHeader exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function pause() As MessagingService.IMPauseResult
        Dim RetVal As MessagingService.IMPauseResult = Nothing

        Try
            ' Same non-empty session guard; a Nothing result also covers a skipped call.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.pause(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "pause exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function play(ByVal pMessageId As String) As MessagingService.IMPlayResult
        Dim RetVal As MessagingService.IMPlayResult = Nothing

        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                ' The two empty strings are fixed arguments; only the message ID comes from the
                ' caller.
                RetVal = m_MessagingService.play(VMSessionID, "", pMessageId, "")
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "play exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function record() As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                ' The second argument is fixed as an empty string.
                RetVal = m_MessagingService.record(VMSessionID, "")
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "record exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function send(ByVal pDestinations() As MessagingService.IMDestination, ByVal pHeaders As MessagingService.IMSendHeaders) As MessagingService.IMSendResult
        Dim RetVal As MessagingService.IMSendResult = Nothing

        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                ' Destinations and headers go to the server as the caller gave them.
                RetVal = m_MessagingService.send(VMSessionID, pDestinations, pHeaders)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "send exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' The brackets let the keyword Stop serve as the method name.
    ''' </summary>
    Public Function [stop]() As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.stop(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "stop exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function fastbackward() As MessagingService.IMFastBackwardResult
        Dim RetVal As MessagingService.IMFastBackwardResult = Nothing

        Try
            ' Same non-empty session guard as the other playback controls.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.fastbackward(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "callback exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function callback(ByVal pPhoneNumber As String, ByVal pMessageId As String, ByVal pBlocking As Boolean) As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                ' pBlocking is passed through unchanged together with the number and message ID.
                RetVal = m_MessagingService.callback(VMSessionID, pPhoneNumber, pMessageId, pBlocking)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "callback exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function fastforward() As MessagingService.IMFastForwardResult
        Dim RetVal As MessagingService.IMFastForwardResult = Nothing

        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                ' Same non-empty session guard as fastbackward.
                RetVal = m_MessagingService.fastforward(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "callback exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function modifyVoiceMail(ByVal itemId As String, _
                                    ByVal newState As MessagingService.ChangeVoiceMailState) _
                             As MessagingService.AlcStatus
        Dim RetVal As MessagingService.AlcStatus = Nothing

        Try
            ' The invoke is built here from the arguments and the VM session, so callers never
            ' supply a session for it.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                Dim invoke As New MessagingService.ModifyVoiceMail

                invoke.itemId = itemId
                invoke.newState = newState
                invoke.sessionId = VMSessionID
                RetVal = m_MessagingService.modifyVoiceMail(invoke)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "modifyVoiceMail exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function hangup() As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            ' Same non-empty session guard; Nothing covers both a skipped call and an exception.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.hangup(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "hangup exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Sub deleteAllMessages()
        Try
            ' Unlike the calls above, this accepts an empty VM session and skips only a Nothing
            ' one. Failures are only logged, since the Sub returns no result.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                m_MessagingService.deleteAllMessages(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deleteAllMessages exception occur: " + ex.ToString())
        End Try
    End Sub

    Public Sub deleteMessages(ByVal pMessageIdList() As String)
        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                ' The message ID list goes to the server unchecked, even when it is Nothing or
                ' empty.
                m_MessagingService.deleteMessages(VMSessionID, pMessageIdList)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "deleteMessages exception occur: " + ex.ToString())
        End Try
    End Sub

    ' 9.8.5	getCapabilities
    Public Function getCapabilities() As MessagingService.IMCapabilities
        Dim RetVal As MessagingService.IMCapabilities = Nothing

        Try
            ' Also accepts an empty VM session; only a Nothing one skips the call.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                RetVal = m_MessagingService.getCapabilities(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getCapabilities exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function getCounters() As MessagingService.IMMsgCounters
        Dim RetVal As MessagingService.IMMsgCounters = Nothing

        Try
            ' Same Nothing-only guard as getCapabilities.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                RetVal = m_MessagingService.getCounters(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getCounters exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function getDraftUrl() As MessagingService.IMGetResult
        Dim RetVal As MessagingService.IMGetResult = Nothing

        Try
            ' Same Nothing-only guard; the result is returned unchanged.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                RetVal = m_MessagingService.getDraftUrl(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getDraftUrl exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function getMessages(ByVal pIndex As Integer, ByVal pNbItems As Integer) As MessagingService.IMMsgHeader()
        Dim RetVal() As MessagingService.IMMsgHeader = Nothing

        Try
            ' pIndex and pNbItems are passed through unchecked. The array is Nothing when the call
            ' is skipped or fails.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                RetVal = m_MessagingService.getMessages(VMSessionID, pIndex, pNbItems)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getMessages exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function getMessageUrl(ByVal pMessageId As String) As String()
        Dim RetVal() As String = Nothing

        Try
            ' Same Nothing-only guard. The returned array is Nothing on a skip or an exception.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                RetVal = m_MessagingService.getMessageUrl(VMSessionID, pMessageId)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getMessageUrl exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function getStatus() As MessagingService.IMResult
        Dim RetVal As MessagingService.IMResult = Nothing

        Try
            ' Same Nothing-only guard as getCounters.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                RetVal = m_MessagingService.getStatus(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "getStatus exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    Public Function loadMessages(ByVal pFilters() As MessagingService.IMMsgType) As MessagingService.IMMsgCounters
        Dim RetVal As MessagingService.IMMsgCounters = Nothing

        Try
            ' The filter array goes to the server as given, and the server's counters are
            ' returned.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) Then
                RetVal = m_MessagingService.loadMessages(VMSessionID, pFilters)

            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "loadMessages exception occur: " + ex.ToString())
        End Try

        Return RetVal
    End Function

    '''<summary>
    ''' Allow to gets the state of all configured mail boxes on the OXO or indicates that not Pbx gateway is configured.
    '''</summary>
    '''<returns>GetMailBoxResult</returns>
    '''<remarks></remarks>
    Public Function getMailBox() As MessagingService.GetMailBoxResult
        Dim RetVal As MessagingService.GetMailBoxResult = Nothing
        Try
            ' Needs a non-empty VM session, like the playback controls.
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                RetVal = m_MessagingService.getMailBox(VMSessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "notifyVoiceMail exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    '''<summary>
    ''' Allow to notify the OXO how to notify voice Mail arrival.
    '''</summary>
    '''<param name="mode"></param>
    '''<returns>AlcStatus</returns>
    '''<remarks></remarks>
    Public Function setMailBox(ByVal mode As MessagingService.MailBoxMode) As MessagingService.AlcStatus
        Dim RetVal As MessagingService.AlcStatus = Nothing
        Try
            If Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                ' Builds the invoke from the mode and the VM session, so the caller supplies only
                ' the mode.
                Dim invoke As New MessagingService.SetMailBoxInvoke
                invoke.mode = mode
                invoke.sessionId = VMSessionID
                RetVal = m_MessagingService.setMailBox(invoke)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "setMailBox exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    '''<summary>
    ''' Allow to notify the OXO how to notify voice Mail arrival.
    '''</summary>
    '''<param name="eMailAddress"></param>
    '''<param name="options"></param>
    '''<returns>AlcStatus</returns>
    '''<remarks></remarks>
    Public Function notifyVoiceMail(ByVal eMailAddress As String, ByVal options As MessagingService.NotifyVoiceMailOptions) As MessagingService.AlcStatus
        Dim RetVal As MessagingService.AlcStatus = Nothing
        Try
            ' Builds the invoke from the address, the options and the VM session. A missing proxy
            ' or an empty session yields Nothing.
            If Not m_MessagingService Is Nothing AndAlso Not m_MessagingService Is Nothing AndAlso Not (VMSessionID Is Nothing) AndAlso (VMSessionID.Length <> 0) Then
                Dim invoke As New MessagingService.NotifyVoiceMail
                invoke.eMailAddress = eMailAddress
                invoke.sessionId = VMSessionID
                invoke.options = options
                RetVal = m_MessagingService.notifyVoiceMail(invoke)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "notifyVoiceMail exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    '''<summary>
    ''' Event that allows the Collaboration entity to be notified that a voice mail has arrived.
    '''</summary>
    '''<param name="EvtMailNotif"></param>
    '''<remarks></remarks>
    Public Sub _OnMailNotif(ByVal EvtMailNotif As ValtaZa.MessagingService.MailNotifEvent) Handles m_soapEvent.OnMailNotif
        ' Fires only while m_soapEvent holds a channel, and relays the notification unchanged.
        RaiseEvent OnMailNotif(EvtMailNotif)
    End Sub

    '''<summary>
    ''' Event that allows the Collaboration entity to be notified that the MWI server or a mailbox is available/unavailable.
    '''</summary>
    '''<param name="EvtMailBoxState"></param>
    '''<remarks></remarks>
    Public Sub _OnMailBoxState(ByVal EvtMailBoxState As ValtaZa.MessagingService.MailBoxStateEvent) Handles m_soapEvent.OnMailBoxState
        ' Same relay as _OnMailNotif for mailbox state changes.
        RaiseEvent OnMailBoxState(EvtMailBoxState)
    End Sub
#End Region

#End Region

#Region "XmlSupervisionService"

#Region "XmlSupervisionService Instanciation"

#Region "XmlSupervisionService Variables"
    Private m_SupervisionService As SupervisionService.XmlSupervisionService

#End Region

#Region "XmlSupervisionService register"
    Private Function InitializeSupervisionService(ByVal proxySettings As ProxySettings) As Boolean
        ' Always creates a new proxy, like the Oxo initialiser.
        m_SupervisionService = CType(RetryProxy.CreateProxy(GetType(SupervisionService.XmlSupervisionService)), SupervisionService.XmlSupervisionService)
        m_SupervisionService.Proxy = proxySettings.Proxy
        m_SupervisionService.ConnectionGroupName = "XmlSupervisionService"
        ' Normalises a Nothing session, as the Oxo initialiser does.
        If m_SessionID Is Nothing Then
            m_SessionID = ""
        End If
    End Function

#End Region

#Region "XmlSupervisionService Set Hostname and Port"
    ''' <summary>
    ''' Uses the same rebuild rule as the other services, with the XmlSupervision service name.
    ''' </summary>
    Private Sub _SupervisionOnHostnameChange(ByVal _hostname As String) Handles m_InstanceOnMe.OnHostNameChange
        If Not m_SupervisionService Is Nothing Then
            m_SupervisionService.Url = SetAddress() + "XmlSupervision"
        End If
    End Sub

    Private Sub _SupervisionOnPortChange(ByVal _port As String) Handles m_InstanceOnMe.OnPortChange
        If Not m_SupervisionService Is Nothing Then
            m_SupervisionService.Url = SetAddress() + "XmlSupervision"
        End If
    End Sub

    Private Sub _SupervisionOnPortTypeChange(ByVal _type As Integer) Handles m_InstanceOnMe.OnPortTypeChange
        If Not m_SupervisionService Is Nothing Then
            m_SupervisionService.Url = SetAddress() + "XmlSupervision"
        End If
    End Sub

#End Region

#End Region

#Region "XmlSupervisionService members"

    Public Function Supervise(ByVal Invoke As SupervisionService.Invoke) As SupervisionService.SuperviseResult
        Dim RetVal As SupervisionService.SuperviseResult = Nothing
        Try
            If Not m_SupervisionService Is Nothing AndAlso Not Invoke Is Nothing Then
                ' Applies the setOXOUserProfile fill rule to the caller's invoke before the
                ' supervise request.
                If Invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        Invoke.sessionId = SessionID
                    End If
                ElseIf Invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        Invoke.sessionId = SessionID
                    End If
                End If
                If Invoke.sessionId IsNot Nothing Then
                    RetVal = m_SupervisionService.supervise(Invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Supervise exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    Public Function Synchronize(ByVal Invoke As SupervisionService.Invoke) As SupervisionService.SynchronizeResult
        Dim RetVal As SupervisionService.SynchronizeResult = Nothing
        Try
            If Not m_SupervisionService Is Nothing AndAlso Not Invoke Is Nothing Then
                ' Uses the same fill rule and the same invoke type as Supervise.
                If Invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        Invoke.sessionId = SessionID
                    End If
                ElseIf Invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        Invoke.sessionId = SessionID
                    End If
                End If
                If Invoke.sessionId IsNot Nothing Then
                    RetVal = m_SupervisionService.synchronize(Invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Supervise exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    Public Function Unsupervise(ByVal Invoke As SupervisionService.Invoke) As SupervisionService.SuperviseResult
        Dim RetVal As SupervisionService.SuperviseResult = Nothing
        Try
            If Not m_SupervisionService Is Nothing AndAlso Not Invoke Is Nothing Then
                ' Uses the same fill rule. Supervise and Unsupervise both return a
                ' SuperviseResult.
                If Invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        Invoke.sessionId = SessionID
                    End If
                ElseIf Invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        Invoke.sessionId = SessionID
                    End If
                End If
                If Invoke.sessionId IsNot Nothing Then
                    RetVal = m_SupervisionService.unsupervise(Invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "Unsupervise exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    Public Function subscribe() As SupervisionService.AlcStatus
        Dim RetVal As SupervisionService.AlcStatus = Nothing
        Dim invoke As New SupervisionService.SubscribeInvoke
        Try
            ' The invoke is created above, so only a missing proxy can make this guard fail.
            If Not m_SupervisionService Is Nothing AndAlso Not invoke Is Nothing Then
                If invoke.sessionId Is Nothing Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                ElseIf invoke.sessionId.Length = 0 Then
                    If (SessionID IsNot Nothing) AndAlso (SessionID.Length <> 0) Then
                        invoke.sessionId = SessionID
                    End If
                End If
                ' With ID -1, for example after a link down and before the restart, subscribeId
                ' keeps the value the new invoke was created with.
                If m_EventSubscribeID <> -1 Then
                    invoke.subscribeId = m_EventSubscribeID
                End If
                ' The request is sent only when a session was filled in.
                If invoke.sessionId IsNot Nothing Then
                    RetVal = m_SupervisionService.subscribe(invoke)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "subscribe exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    Public Function unsubscribe() As SupervisionService.AlcStatus
        Dim RetVal As SupervisionService.AlcStatus = Nothing
        Try
            ' Needs only a non-Nothing SessionID; an empty one is sent unchanged.
            If Not m_SupervisionService Is Nothing AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_SupervisionService.unsubscribe(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "unsubscribe exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    Public Function snapshot() As SupervisionService.SynchronizeResult
        Dim RetVal As SupervisionService.SynchronizeResult = Nothing
        Try
            ' Same guard as unsubscribe. The snapshot comes back as a SynchronizeResult, the type
            ' Synchronize also returns.
            If Not m_SupervisionService Is Nothing AndAlso Not (SessionID Is Nothing) Then
                RetVal = m_SupervisionService.snapshot(SessionID)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(Assembly.XMLServices, Severity.Error, Category.Unexpected, "snapshot exception occur: " + ex.ToString())
        End Try
        Return RetVal
    End Function

    ''' <summary>
    ''' Relays supervision notifications from the channel unchanged.
    ''' </summary>
    Public Sub _OnSupervisions(ByVal EvtSupervisions() As SupervisionService.Supervision) Handles m_soapEvent.OnSupervisions
        RaiseEvent OnSupervisions(EvtSupervisions)
    End Sub

    ''' <summary>
    ''' Relays device notifications from the channel unchanged.
    ''' </summary>
    Public Sub _OnDevices(ByVal EvtDevices() As SupervisionService.Device) Handles m_soapEvent.OnDevices
        RaiseEvent OnDevices(EvtDevices)
    End Sub

#End Region

#End Region
End Class

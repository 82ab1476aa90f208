Imports AocCommon
Imports AocCommon.Telephony.CTI.XmlSrv


Namespace Supervision.Listeners

    ''' <summary>
    ''' La classe con i riferimenti ai web services
    ''' </summary>
    ''' <remarks></remarks>
    Public Class HttpSoapEventRemoteListener
        Inherits HttpSoapEventListener
        Implements IListener


#Region "Constants"
        ''' <summary>
        ''' SetAddress joins Http or Https, the host, an optional ":port" and FrameworkBaseAddress,
        ''' and the constructor then appends the service name ("XmlApp" or "XmlSupervision") to the
        ''' result.
        ''' </summary>
        Protected Const Http As String = "http://"
        Protected Const Https As String = "https://"
        Protected Const BaseAddress As String = "/services/"
        Protected Const FrameworkBaseAddress As String = "/services/xmlsrv/services/"
        Protected Const ConventionalHttpPort As String = ":80"
        Protected Const DirectPort As String = ":8892"
#End Region

#Region "Properties"

        ''' <summary>
        ''' The event channel for this listener. WithEvents routes its OnStartSubscribeAppResponse,
        ''' OnSoapEventLinkDown, OnSupervisions and OnDevices events to the handlers below. It is
        ''' Nothing while no channel is open, and EventStartSubscribe only creates a new one in that
        ''' state.
        ''' </summary>
        Private WithEvents m_soapEvent As OtsSoapEvent
#End Region

#Region "Events"

        ''' <summary>
        ''' Raised with InService only after a successful supervision subscribe. It is raised with
        ''' OutOfService after login or subscribe exceptions, after an unsubscribe reply, and when
        ''' the link goes down.
        ''' </summary>
        Public Event ConnectionStatusChangeEventHandler(ByVal sender As Object, _
              ByVal e As ConnectionStatusEventArgs) Implements IListener.ConnectionStatusChangeEventHandler

#End Region


#Region "Variables"

        ''' <summary>
        ''' The application service handles login and stopSubscribeApp. Its Url is also given to the
        ''' event channel as its destination, so both talk to the same XmlApp endpoint.
        ''' </summary>
        Private m_xmlApp As ValtaZa.AppService.XmlAppService
        Private m_xmlSupervision As ValtaZa.SupervisionService.XmlSupervisionService

        ''' <summary>
        ''' Set only by a successful loginFromApp. It is sent with subscribe, snapshot and
        ''' unsubscribe, and it is emptied when any of those answers code 55, so later calls send an
        ''' empty id until the next successful login.
        ''' </summary>
        Private m_SessionID As String
        Private m_site As Site
        Private m_Hostname As String
        Private m_Port As String
        Private m_WebProxy As System.Net.IWebProxy
        ''' <summary>
        ''' -1 means no event subscription. OnStartSubscribeAppResponse stores the server's id here,
        ''' and UnSubscribe and EventStopSubscribe put it back to -1. EventStartSubscribe opens a
        ''' channel only while it is -1.
        ''' </summary>
        Private m_EventSubscribeID As Long = -1
        ''' <summary>
        ''' Set by EventStopSubscribe and cleared by EventStartSubscribe. OnSoapEventLinkDown and
        ''' LinkDownWaitProc check it, so a channel closed on request does not trigger the
        ''' out-of-service and retry path.
        ''' </summary>
        Private m_EvtStopRequested As Boolean = False

        ' Soap Event buffer management
        Private Shared m_SoapEventLinkDownTriggerEvt As New Threading.ManualResetEvent(False)
        ''' <summary>
        ''' Holds the wait registered by the latest link down. Each new link down replaces it.
        ''' </summary>
        Private m_LinkDownTask As TaskInfo

        ' Monitoring management
        Private m_MonitoringStopTriggerEvt As New Threading.AutoResetEvent(False)
        Private m_supervision As SupervisionManager
#End Region

#Region "Constructors"

        ''' <summary>
        ''' The site must not be Nothing, because its address, port and name are read at once. The
        ''' ServicePointManager settings below are process-wide, so they apply to every HTTP
        ''' connection in the process, not only to this site.
        ''' </summary>
        Public Sub New(ByVal site As Site, _
            Optional ByVal proxy As System.Net.IWebProxy = Nothing)

            m_site = site
            m_Hostname = m_site.IPAddress
            m_Port = m_site.Port
            m_WebProxy = proxy

            System.Net.ServicePointManager.CertificatePolicy = New ValtaZa.Configuration.CertificateValidation
            ' With Expect100Continue off, request bodies are sent without first waiting for a "100
            ' Continue" reply. With the Nagle algorithm off, small SOAP packets are sent
            ' immediately rather than batched.
            Net.ServicePointManager.Expect100Continue = False
            Net.ServicePointManager.UseNagleAlgorithm = False

            m_xmlApp = New ValtaZa.AppService.XmlAppService
            m_xmlSupervision = CType(RetryProxy.CreateProxy _
                (GetType(ValtaZa.SupervisionService.XmlSupervisionService)), ValtaZa.SupervisionService.XmlSupervisionService)

            m_xmlApp.Proxy = m_WebProxy
            m_xmlSupervision.Proxy = m_WebProxy

            ' Using the site name as the connection group keeps requests to different sites on
            ' separate pooled connections, while both clients of one site share a group.
            m_xmlApp.ConnectionGroupName = m_site.Name
            m_xmlSupervision.ConnectionGroupName = m_site.Name

            m_xmlApp.Url = SetAddress() & "XmlApp"
            m_xmlSupervision.Url = SetAddress() & "XmlSupervision"

        End Sub

#End Region

#Region "Dispose"
        Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
            ' This is the standard dispose pattern: the managed cleanup runs here, and
            ' SuppressFinalize stops the finalizer from repeating it.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <exclude />
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Only the first call with disposing True stops the event subscription, which involves
            ' a network call. A call with disposing False does no network work. m_disposed is set
            ' on every call either way.
            If Not Me.m_disposed Then
                If disposing Then
                    EventStopSubscribe()
                End If
            End If
            Me.m_disposed = True
        End Sub
#End Region

#Region "Connect"


        Public Overloads Function Connect() As Boolean Implements IListener.Connect

            ' Connecting only opens the event channel. Login and supervision subscribe happen
            ' later, in OnStartSubscribeAppResponse, once the server returns a subscribe id.
            EventStartSubscribe()

        End Function

        ''' <summary>
        ''' Do the login to Midw.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Subscribe()

            ' Does nothing while m_bIsConnected is True. Otherwise it logs in, then subscribes
            ' supervision for the returned session under the current event subscribe id. Only when
            ' both calls answer code 0 does it set m_bIsConnected and raise InService; every other
            ' outcome leaves the flag False.
            Dim appLogin As ValtaZa.AppService.AppLogin
            Try
                If Not (m_bIsConnected) Then

                    Dim loginResponse As ValtaZa.AppService.AlcLogonResult

                    appLogin = New ValtaZa.AppService.AppLogin
                    ' The login uses a fixed application id and the default line "100". When the
                    ' site already lists devices, the line is replaced by the number of the first
                    ' device.
                    appLogin.applicationId = "OXOWebServices"
                    appLogin.lineNumber = "100"

                    If m_site IsNot Nothing AndAlso m_site.Devices IsNot Nothing Then
                        If m_site.Devices.Count > 0 Then
                            appLogin.lineNumber = m_site.Devices.GetDevices()(0).Number
                        Else
                            ' With an empty device list, the list is refreshed, but this login
                            ' still uses line "100".
                            m_site.UpdateDeviceList()
                        End If
                    End If

                    appLogin.CompetingSession = True
                    appLogin.CompetingSession = True

                    loginResponse = m_xmlApp.loginFromApp(appLogin)

                    If Not (loginResponse Is Nothing) Then

                        If Not (loginResponse.status Is Nothing) Then

                            ' Status 0 continues to the supervision subscribe. Status 5 only
                            ' refreshes the device list. Any other code is logged together with
                            ' the site's name and IP.
                            Select Case loginResponse.status.code
                                Case 0

                                    m_SessionID = loginResponse.sessionId

                                    Dim subInv As New ValtaZa.SupervisionService.SubscribeInvoke
                                    subInv.sessionId = m_SessionID
                                    ' This ties the supervision subscription to the event channel.
                                    ' It is still -1 if Subscribe runs before
                                    ' OnStartSubscribeAppResponse has stored an id.
                                    subInv.subscribeId = m_EventSubscribeID
                                    Dim response As ValtaZa.SupervisionService.AlcStatus = m_xmlSupervision.subscribe(subInv)

                                    If response IsNot Nothing Then
                                        If response.code = 0 Then
                                            m_bIsConnected = True
                                            RaiseEvent ConnectionStatusChangeEventHandler(Me, _
                                                    New ConnectionStatusEventArgs(ConnectionStatus.InService))
                                        Else
                                            Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Errore, _
                                                Category.XmlSrv, _
                                                "Supervision Listener Connect response error: Code " & _
                                                response.code.ToString & " - Label " & _
                                                response.label)
                                            ' m_bIsConnected stays False here, so the next
                                            ' Subscribe call performs a full login again.
                                            If response.code = 55 Then
                                                m_SessionID = String.Empty
                                            End If
                                        End If
                                    End If


                                Case 5 ' Session Already exists
                                    ' No session id is stored and m_bIsConnected stays False, so
                                    ' this path ends without InService.
                                    m_site.UpdateDeviceList()

                                Case Else
                                    Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Errore, _
                                        Category.XmlSrv, _
                                        "Supervision Listener Connect LoginFromApp response error: Code " & _
                                        loginResponse.status.code.ToString & " - Label " & _
                                        loginResponse.status.label & " - Site Name:" & _
                                        m_site.Name & "/ IP:" & m_site.IPAddress)
                            End Select
                        Else
                            Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Errore, _
                                Category.XmlSrv, "LoginFromApp empty result status")
                        End If
                    Else
                        Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Errore, _
                            Category.XmlSrv, "LoginFromApp empty result")
                    End If
                End If

            Catch wex As System.Web.Services.Protocols.SoapHeaderException
                ' SOAP header and web exceptions only mark the listener out of service. The
                ' general Catch below also logs the exception text.
                m_bIsConnected = False
                RaiseEvent ConnectionStatusChangeEventHandler(Me, _
                    New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))

            Catch wex As System.Net.WebException
                m_bIsConnected = False
                RaiseEvent ConnectionStatusChangeEventHandler(Me, _
                    New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))

            Catch ex As Exception
                m_bIsConnected = False
                RaiseEvent ConnectionStatusChangeEventHandler(Me, _
                    New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))

                Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Allarme, _
                    Category.TapiUnmanaged, ex.ToString)

            End Try

        End Sub

#End Region

#Region "Disconnect"


#End Region

#Region "Unsubscribe"

        Public Overloads Function Disconnect() As Boolean Implements IListener.Disconnect
            ' The event subscription is stopped first: UnSubscribe resets its id.
            EventStopSubscribe()

            UnSubscribe()
            ' UnSubscribe clears m_bIsConnected on both its normal path and its Catch path, so
            ' this evaluates to True once it returns.
            Return Not m_bIsConnected
        End Function


        ''' <summary>
        ''' OutOfService is raised only when the service actually replies. OnConnectionStatusChange
        ''' also calls this on link loss, possibly with an already emptied session id.
        ''' </summary>
        Public Overrides Sub UnSubscribe()
            Try
                If Not (m_xmlSupervision Is Nothing) Then
                    Dim unregResponse As ValtaZa.SupervisionService.AlcStatus
                    unregResponse = m_xmlSupervision.unsubscribe(m_SessionID)

                    If Not (unregResponse Is Nothing) Then
                        RaiseEvent ConnectionStatusChangeEventHandler(Me, _
                                    New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
                        ' Even for a nonzero code, OutOfService has already been raised and
                        ' m_bIsConnected is still cleared below. The code is only logged.
                        If unregResponse.code <> 0 Then
                            Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Errore, _
                                Category.XmlSrv, _
                                "Supervision Listener Disconnect response error: Code " & _
                                unregResponse.code.ToString & " - Label " & _
                                unregResponse.label)
                            If unregResponse.code = 55 Then
                                m_SessionID = String.Empty
                            End If

                        End If
                    End If
                End If
                m_bIsConnected = False

            Catch ex As Exception
                Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Allarme, _
                    Category.TapiUnmanaged, ex.ToString)
                m_bIsConnected = False
                RaiseEvent ConnectionStatusChangeEventHandler(Me, _
                    New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
            End Try
            ' This reset sits outside the Try, so it happens even when unsubscribe throws.
            ' EventStartSubscribe needs -1 here before it will open a new channel.
            m_EventSubscribeID = -1
        End Sub

#End Region

#Region "Snapshot"
        ''' <summary>
        ''' Do a Midw snapshot
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub Snapshot()

            ' Merges the server's full supervision state into the site's devices, matching by
            ' number. For example, with snapshot numbers 201 and 202 and a site holding only 201,
            ' device 201 is updated in place, while 202 is created, added and then updated.
            ' Devices missing from the snapshot are left in the list.
            Try
                If Not (m_xmlSupervision Is Nothing) Then
                    Dim snapshotResult As ValtaZa.SupervisionService.SynchronizeResult = m_xmlSupervision.snapshot(m_SessionID)
                    Dim supervisionItem As ValtaZa.SupervisionService.Supervision
                    If Not (snapshotResult Is Nothing) AndAlso Not (snapshotResult.status Is Nothing) Then
                        If snapshotResult.status.code = 0 Then
                            If Not (snapshotResult.supervisions Is Nothing) Then
                                For Each supervisionItem In snapshotResult.supervisions
                                    Dim bFound As Boolean = False
                                    Dim dev As Device
                                    For Each dev In m_site.Devices
                                        If dev.Number.Equals(supervisionItem.number) Then
                                            dev.UpdateDevice(supervisionItem)
                                            bFound = True
                                            Exit For
                                        End If
                                    Next
                                    If Not bFound Then
                                        ' An unknown number becomes a new Device with two empty
                                        ' strings as its first arguments. It is added to the
                                        ' site's list first and then filled from the supervision
                                        ' data.
                                        dev = New Device("", "", supervisionItem.number, m_site)
                                        m_site.Devices.AddDevice(dev)
                                        dev.UpdateDevice(supervisionItem)
                                    End If
                                Next
                            End If
                        Else
                            Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Errore, _
                                Category.XmlSrv, _
                                "Supervision Listener snapshot response error: Code " & _
                                snapshotResult.status.code.ToString & " - Label " & _
                                snapshotResult.status.label)
                            If snapshotResult.status.code = 55 Then
                                m_SessionID = String.Empty
                            End If

                        End If
                    End If
                End If

            Catch ex As Exception
                ' Unlike in Subscribe, an exception here only clears the connected flag; no status
                ' event is raised.
                m_bIsConnected = False
                Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Allarme, _
                    Category.TapiUnmanaged, ex.ToString)
            End Try

        End Sub
#End Region

#Region "Event Subscribtion Start/Stop"

        ''' <summary>
        ''' Opens a new OtsSoapEvent channel to the XmlApp URL and requests an application
        ''' subscription; the answer arrives in OnStartSubscribeAppResponse. The call does nothing
        ''' while a subscribe id is held or a channel object still exists, so repeated calls from
        ''' Connect and WaitProc do not stack channels.
        ''' </summary>
        Private Sub EventStartSubscribe()
            Try
                If m_EventSubscribeID = -1 AndAlso m_soapEvent Is Nothing Then
                    m_EvtStopRequested = False

                    m_soapEvent = New OtsSoapEvent
                    m_soapEvent.DestUrl = m_xmlApp.Url

                    ' The channel gets a fresh default ProxySettings instance, not the IWebProxy
                    ' passed to the constructor.
                    Dim soapSettings As New Configuration.ProxySettings()
                    m_soapEvent.ProxySettings = soapSettings
                    m_soapEvent.SendStartSubscribeAppMessage("OXOWebServices")
                End If

            Catch ex As Exception
                Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Allarme, _
                    Category.TapiUnmanaged, ex.ToString)
            End Try

        End Sub

        Private Sub EventStopSubscribe()
            Try
                ' The flag is set before anything else, so link-down callbacks caused by closing
                ' the channel are ignored.
                m_EvtStopRequested = True

                ' The server is told to stop, and the channel is disposed, only when both a
                ' channel and a subscribe id exist. A channel still waiting for its id is left as
                ' it is.
                If Not m_soapEvent Is Nothing And Not m_EventSubscribeID = -1 Then
                    Dim stpSubInv As New ValtaZa.AppService.StopSubscribeInvoke
                    stpSubInv.applicationId = "OXOWebServices"
                    stpSubInv.subscribeId = m_EventSubscribeID
                    m_xmlApp.stopSubscribeApp(stpSubInv)

                    m_soapEvent.Dispose()
                    m_soapEvent = Nothing
                End If

            Catch ex As Exception
                Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, Severity.Allarme, _
                    Category.TapiUnmanaged, ex.ToString)
            End Try

            ' The reset happens even when stopSubscribeApp throws, so a later EventStartSubscribe
            ' is not blocked by a stale id.
            m_EventSubscribeID = -1
        End Sub

#End Region

#Region "Soap Event callback"
        Private Sub OnStartSubscribeAppResponse(ByVal label As String, _
                                                ByVal code As Integer, _
                                                ByVal subscribeId As Long) Handles m_soapEvent.OnStartSubscribeAppResponse

            ' The id must be stored before Subscribe, which sends it with the supervision
            ' subscribe. Snapshot then loads the current device state, and it runs even when
            ' Subscribe failed, using whatever session id is held. The label and code arguments
            ' are not examined.
            m_EventSubscribeID = subscribeId
            Subscribe()
            Snapshot()
        End Sub

        Public Sub OnSoapEventLinkDown() Handles m_soapEvent.OnSoapEventLinkDown
            ' The end of a channel that EventStopSubscribe stops is no link down.
            If m_EvtStopRequested Then Exit Sub
            ' Create a thread to wait for an event to be set
            m_LinkDownTask = New TaskInfo
            m_LinkDownTask.service = Me
            ' With a timeout of 0 and executeOnlyOnce True, the thread pool runs LinkDownWaitProc
            ' once, almost at once, whether or not the shared event is set. Recovery therefore
            ' happens off the channel's event thread.
            m_LinkDownTask.Handle = System.Threading.ThreadPool.RegisterWaitForSingleObject( _
                                                        m_SoapEventLinkDownTriggerEvt, _
                                                        AddressOf LinkDownWaitProc, m_LinkDownTask, _
                                                        0, True)

        End Sub

        Public Shared Sub LinkDownWaitProc(ByVal task As Object, _
                    ByVal timedOut As Boolean)

            ' Marks the start of link-down recovery in the log. The trace is written at Errore
            ' severity.
            Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, _
                            Severity.Errore, _
                            Category.XmlSrv, _
                            "Begin sub XmlServices::LinkDownWaitProc")

            Dim ti As TaskInfo = CType(task, TaskInfo)
            If Not (ti Is Nothing) Then
                If Not (ti.service Is Nothing) Then
                    ' OnConnectionStatusChange raises OutOfService and calls UnSubscribe, which
                    ' also resets the subscribe id to -1. That reset is one of the two conditions
                    ' EventStartSubscribe needs for the later retry.
                    ti.service.OnConnectionStatusChange(ti.service, _
                            New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))

                    If Not (ti.service.m_EvtStopRequested) Then
                        Dim tiNew As New TaskInfo
                        tiNew.service = ti.service
                        ' WaitProc runs when the monitoring event is signalled or, failing that,
                        ' after 30000 ms (30 s). Either way it reopens the event channel.
                        tiNew.Handle = System.Threading.ThreadPool.RegisterWaitForSingleObject( _
                                                ti.service.m_MonitoringStopTriggerEvt, _
                                                AddressOf WaitProc, tiNew, 30000, True)
                    End If

                    ' Clearing m_soapEvent is the other condition EventStartSubscribe needs. It
                    ' happens here, well before the 30-second retry fires.
                    If Not (ti.service.m_soapEvent Is Nothing) Then
                        ti.service.m_soapEvent.Dispose()
                        ti.service.m_soapEvent = Nothing
                    End If

                End If
            End If
            Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, _
                            Severity.Errore, _
                            Category.XmlSrv, _
                            "End sub XmlServices::LinkDownWaitProc")

        End Sub

        Public Shared Sub WaitProc(ByVal task As Object, _
            ByVal timedOut As Boolean)

            Dim ti As TaskInfo = CType(task, TaskInfo)
            If Not (ti Is Nothing) Then
                If Not (ti.service Is Nothing) Then
                    ' The timedOut argument is ignored, so a signal and a timeout lead to the same
                    ' reconnect attempt.
                    ti.service.EventStartSubscribe()
                    ' Unregistering with Nothing releases the registration. executeOnlyOnce
                    ' already limits it to one callback.
                    ti.Handle.Unregister(Nothing)
                End If
            End If

        End Sub

        Private Sub OnConnectionStatusChange(ByVal sender As Object, ByVal CnxStatus As ConnectionStatusEventArgs)
            ' The given sender is passed on unchanged. For OutOfService, UnSubscribe then raises
            ' OutOfService again if the service replies, so subscribers can receive it twice for
            ' one link loss.
            RaiseEvent ConnectionStatusChangeEventHandler(sender, CnxStatus)

            If CnxStatus.ConnectionStatus = ConnectionStatus.OutOfService Then
                UnSubscribe()
            End If

        End Sub

        ''' <summary>
        ''' Incremental updates are merged by number the same way Snapshot merges its data. Unknown
        ''' numbers become new devices, and Nothing entries are skipped.
        ''' </summary>
        Public Sub OnSupervisions(ByVal EvtSupervisions() As ValtaZa.SupervisionService.Supervision) Handles m_soapEvent.OnSupervisions
            If Not (EvtSupervisions Is Nothing) Then
                Dim updSupervision As ValtaZa.SupervisionService.Supervision
                For Each updSupervision In EvtSupervisions
                    If Not (updSupervision Is Nothing) Then
                        Dim bFound As Boolean = False
                        Dim dev As Device
                        For Each dev In m_site.Devices
                            If dev.Number.Equals(updSupervision.number) Then
                                dev.UpdateDevice(updSupervision)
                                bFound = True
                                Exit For
                            End If
                        Next
                        If Not bFound Then
                            dev = New Device("", "", updSupervision.number, m_site)
                            m_site.Devices.AddDevice(dev)
                            dev.UpdateDevice(updSupervision)
                        End If
                    End If
                Next
            End If
        End Sub

        Public Sub OnDevices(ByVal EvtDevices() As ValtaZa.SupervisionService.Device) Handles m_soapEvent.OnDevices
            If Not (EvtDevices Is Nothing) Then
                Dim updDevice As ValtaZa.SupervisionService.Device
                For Each updDevice In EvtDevices
                    ' ADDED adds a device without checking for an existing number. DELETED removes
                    ' the first device whose number matches, and an unknown number is ignored.
                    ' MODIFIED raises DoDeviceModified for the matching device, or adds the
                    ' unknown number first and then raises it for the new device.
                    Select Case updDevice.status

                        Case ValtaZa.SupervisionService.AlcDeviceStatus.ADDED
                            m_site.Devices.AddDevice(New Device("", "", updDevice.number, m_site))
                        Case ValtaZa.SupervisionService.AlcDeviceStatus.DELETED, ValtaZa.SupervisionService.AlcDeviceStatus.MODIFIED

                            Dim bFound As Boolean = False
                            Dim dev As Device
                            For Each dev In m_site.Devices
                                If dev.Number.Equals(updDevice.number) Then
                                    If updDevice.status = ValtaZa.SupervisionService.AlcDeviceStatus.DELETED Then
                                        ' The loop is left right after the removal, so enumeration
                                        ' does not continue over the changed collection.
                                        m_site.Devices.RemoveDevice(dev)
                                    Else
                                        m_site.Devices.DoDeviceModified(New DeviceEventArgs(dev))
                                    End If

                                    bFound = True
                                    Exit For
                                End If
                            Next

                            If Not bFound And updDevice.status = ValtaZa.SupervisionService.AlcDeviceStatus.MODIFIED Then
                                Dim newDev As New Device("", "", updDevice.number, m_site)
                                m_site.Devices.AddDevice(newDev)
                                m_site.Devices.DoDeviceModified(New DeviceEventArgs(newDev))
                            End If
                    End Select
                Next
            End If
        End Sub

#End Region

        Private Function SetAddress() As String
            Dim result As String = ""

            ' Port "80" gives http with no port. "0" or an empty port gives https with no port. A
            ' port ending in "443", such as "8443", gives https with ":8443". Any other port, such
            ' as "8080", gives http with ":8080".
            If m_Port.Equals("80") Then
                result = Http & m_Hostname & FrameworkBaseAddress

            ElseIf m_Port.Equals("0") Or m_Port.Length = 0 Then
                result = Https & m_Hostname & FrameworkBaseAddress

            Else
                If m_Port.EndsWith("443") Then
                    result = Https & m_Hostname & ":" & m_Port & FrameworkBaseAddress
                Else
                    result = Http & m_Hostname & ":" & m_Port & FrameworkBaseAddress
                End If
            End If

            ' The chosen URL is logged at Errore severity on every call.
            Log_const.MyGLog.Add(AocCommon.Assembly.Telephony, _
                    Severity.Errore, _
                    Category.XmlSrv, _
                    "Using URL: " & result)

            Return result

        End Function


        ''' <summary>
        ''' The Shared wait callbacks receive this object as their state. It carries the listener
        ''' whose fields they use, plus the handle WaitProc needs to unregister itself.
        ''' </summary>
        Private Class TaskInfo
            Public Handle As System.Threading.RegisteredWaitHandle = Nothing
            Public service As HttpSoapEventRemoteListener = Nothing
        End Class
    End Class
End Namespace

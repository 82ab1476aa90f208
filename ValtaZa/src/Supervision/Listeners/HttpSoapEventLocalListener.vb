' Keeps a site's device list in step with a supervision service reached through the session's
' supervision extension. Connect subscribes and then pulls a snapshot. After that, the service's
' events push supervision states and device additions, deletions and changes, which are matched to
' the site's devices by number. The connection flag is set by a successful subscribe and cleared
' by unsubscribe or by any caught error. InService and OutOfService changes go out through
' ConnectionStatusChangeEventHandler. Each service call re-reads the service object from the
' session, and because the field is WithEvents, that assignment also moves the four handlers to
' the object read.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports AocCommon
Imports MeAssembly = AocCommon.Assembly

Namespace Supervision.Listeners
    Public Class HttpSoapEventLocalListener
        Inherits HttpSoapEventListener
        Implements IListener

#Region "Declarations"
        'Members
        Private m_site As Site
        Private m_Hostname As String ' as fqdn or ip address
        Private m_Port As String
        Private m_WebProxy As System.Net.IWebProxy
        ''' <summary>
        ''' Taken from the site once, in the constructor. If the site later gets another supervision
        ''' manager, this listener keeps using the old one.
        ''' </summary>
        Private m_supervision As SupervisionManager

        'Objects
        Private WithEvents service As XMLServices

        'Events
        Public Event ConnectionStatusChangeEventHandler As IListener.ConnectionStatusChangeEventHandlerEventHandler Implements IListener.ConnectionStatusChangeEventHandler
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Copies the site's address, port and supervision manager once. The service object itself
        ''' is looked up later, on each call.
        ''' </summary>
        Public Sub New(ByVal site As Site, Optional ByVal proxy As System.Net.IWebProxy = Nothing)
            MyBase.New()
            Me.m_site = site
            m_Hostname = m_site.IPAddress
            m_Port = m_site.Port

            m_supervision = m_site.Supervision
        End Sub
#End Region

#Region "IDisposable Implementation"

        Public Overloads Sub Dispose() Implements IListener.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean).
            Dispose(True)
            ' Dispose(True) has already done the cleanup, so the finalizer has nothing left to do.
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The only cleanup is dropping service. Because the field is WithEvents, this also
        ''' detaches the four service handlers. The disposed flag is set on every call, so any later
        ''' call skips the block.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' Check to see if Dispose has already been called.
            If Not m_disposed Then
                ' If disposing equals true, dispose all managed
                ' and unmanaged resources.
                If disposing Then
                    ' Dispose managed resources.
                    service = Nothing
                End If

                ' Call the appropriate methods to clean up
                ' unmanaged resources here.
                ' If disposing is false,
                ' only the following code is executed.

                ' Note disposing has been done.
            End If
            m_disposed = True
        End Sub
#End Region

#Region "IListener Implementation"
        ''' <summary>
        ''' Snapshot runs even when Subscribe failed or did nothing. The result is the flag as
        ''' Subscribe left it, unless a snapshot error cleared it.
        ''' </summary>
        Public Function Connect() As Boolean Implements IListener.Connect

            MyGLog.Add(MeAssembly.sv_dial, Severity.sv_debug, Category.debug, "Supervision Local Listener Connect request for site " + Me.m_site.GUID)

            Subscribe()
            MyGLog.Add(MeAssembly.sv_dial, Severity.sv_debug, Category.debug, "Subscribe done for Local Site " + Me.m_site.GUID)

            Snapshot()
            MyGLog.Add(MeAssembly.sv_dial, Severity.sv_debug, Category.debug, "Snapshot done for Local Site " + Me.m_site.GUID)
            Return m_bIsConnected
        End Function

        ''' <summary>
        ''' Works only when not yet connected and when the session has at least one extension item.
        ''' Errors are logged and swallowed; the flag is cleared but no status event is raised.
        ''' </summary>
        Public Overrides Sub Subscribe()
            Try

                ' When the listener is already connected, a second Connect does not resubscribe,
                ' though it still takes a fresh snapshot.
                If Not (Me.m_bIsConnected) Then

                    If (Me.m_supervision IsNot Nothing) AndAlso (Me.m_supervision.Session IsNot Nothing) AndAlso (Me.m_supervision.Session.ExtensionItems.Count > 0) Then

                        ' Looked up by the SupervisionExtension key on every call. Assigning to
                        ' the WithEvents field also moves the event handlers to this object.
                        service = Me.m_supervision.Session.ExtensionItems(AocPhoneExtensions.SupervisionExtension).session

                        If service IsNot Nothing Then
                            Dim alcStatus As SupervisionService.AlcStatus = service.subscribe()

                            If alcStatus IsNot Nothing Then
                                ' Only code 0 counts as success and raises InService. A Nothing
                                ' status leaves the flag and events unchanged.
                                If alcStatus.code = 0 Then
                                    Me.m_bIsConnected = True
                                    RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.InService))
                                Else
                                    MyGLog.Add(MeAssembly.sv_dial, Severity.sv_debug, Category.debug, "Supervision Listener Connect response error: Code " + alcStatus.code.ToString() + " - Label " + alcStatus.label)
                                    ' Only code 55 empties the service's SessionID. Any other
                                    ' error code is just logged, and the flag stays as it was.
                                    If alcStatus.code = 55 Then
                                        service.SessionID = String.Empty
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            Catch ex As SoapHeaderException
                ' Both catches behave the same: they log, clear the flag and do not rethrow.
                Me.m_bIsConnected = False

                MyGLog.Add(MeAssembly.sv_dial, Severity.sv_error, Category.errors, ex.ToString)

            Catch ex As Exception
                Me.m_bIsConnected = False

                MyGLog.Add(MeAssembly.sv_dial, Severity.sv_error, Category.errors, ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Does not check the connection flag, so it asks for a snapshot whenever the session and
        ''' service exist.
        ''' </summary>
        Public Overrides Sub Snapshot()
            Try
                If (Me.m_supervision IsNot Nothing) AndAlso (Me.m_supervision.Session IsNot Nothing) AndAlso (Me.m_supervision.Session.ExtensionItems.Count > 0) Then
                    service = Me.m_supervision.Session.ExtensionItems(AocPhoneExtensions.SupervisionExtension).session

                    If service IsNot Nothing Then
                        Dim synchronizeResult As SupervisionService.SynchronizeResult = service.snapshot()

                        If synchronizeResult IsNot Nothing AndAlso synchronizeResult.status IsNot Nothing Then
                            ' With a non-zero status code, no devices are touched; the error is
                            ' only logged.
                            If synchronizeResult.status.code = 0 Then
                                If synchronizeResult.supervisions IsNot Nothing Then
                                    Dim supervisionItem As SupervisionService.Supervision

                                    For Each supervisionItem In synchronizeResult.supervisions

                                        Dim b_found As Boolean = False
                                        Dim dev As Device

                                        ' Stops at the first device whose Number equals the item's
                                        ' number. A Device with a Nothing Number would throw here,
                                        ' ending in the catch below.
                                        For Each dev In m_site.Devices
                                            If dev.Number.Equals(supervisionItem.number) Then
                                                dev.UpdateDevice(supervisionItem)
                                                b_found = True
                                                Exit For
                                            End If
                                        Next

                                        If Not b_found Then
                                            ' The new device gets empty strings and then this
                                            ' supervision item.
                                            dev = New Device("", "", supervisionItem.number, m_site)
                                            ' AddDevice raises Added before UpdateDevice runs, so
                                            ' Added handlers see the new device without the item's
                                            ' data.
                                            m_site.Devices.AddDevice(dev)
                                            dev.UpdateDevice(supervisionItem)
                                        End If

                                    Next
                                End If
                            Else
                                MyGLog.Add(MeAssembly.sv_dial, Severity.sv_debug, Category.debug, "Supervision Listener snapshot response error: Code " + synchronizeResult.status.code.ToString() + " - Label " + synchronizeResult.status.label)
                                If synchronizeResult.status.code = 55 Then
                                    service.SessionID = String.Empty
                                End If
                            End If
                        End If

                    End If
                End If
            Catch ex As Exception
                ' A snapshot error clears the flag but raises no OutOfService event.
                Me.m_bIsConnected = False

                MyGLog.Add(MeAssembly.sv_dial, Severity.sv_error, Category.errors, ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' UnSubscribe clears the flag on both its normal and its exception path, so this returns
        ''' True unless a status handler reconnects in between.
        ''' </summary>
        Public Function Disconnect() As Boolean Implements IListener.Disconnect
            UnSubscribe()
            Return Not m_bIsConnected
        End Function

        ''' <summary>
        ''' Uses the same session and extension lookup as Subscribe and ends with the flag cleared,
        ''' whether or not the guards passed.
        ''' </summary>
        Public Overrides Sub UnSubscribe()
            Try
                If (Me.m_supervision IsNot Nothing) AndAlso (Me.m_supervision.Session IsNot Nothing) AndAlso (Me.m_supervision.Session.ExtensionItems.Count > 0) Then
                    service = Me.m_supervision.Session.ExtensionItems(AocPhoneExtensions.SupervisionExtension).session

                    If service IsNot Nothing Then
                        Dim alcStatus As SupervisionService.AlcStatus = service.unsubscribe()

                        If alcStatus IsNot Nothing Then
                            ' OutOfService is raised for any returned status, even an error code.
                            ' A Nothing status raises no event.
                            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
                            If (alcStatus.code <> 0) Then
                                MyGLog.Add(MeAssembly.sv_dial, Severity.sv_debug, Category.debug, "Supervision Listener Disconnect response error: Code " + alcStatus.code.ToString() + " - Label " + alcStatus.label)
                                If alcStatus.code = 55 Then
                                    service.SessionID = String.Empty
                                End If
                            End If
                        End If
                    End If
                End If
                ' Cleared even when there was no session, no service or no status, so the listener
                ' always counts as disconnected afterward.
                Me.m_bIsConnected = False
            Catch ex As Exception
                MyGLog.Add(MeAssembly.sv_dial, Severity.sv_error, Category.errors, ex.ToString)

                Me.m_bIsConnected = False
                ' Unlike Subscribe and Snapshot, an error here still tells listeners that the
                ' service is out of service.
                RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
            End Try
        End Sub

#End Region

#Region "IXMLSupervisionServices Implementation"
        ''' <summary>
        ''' UnSubscribe may already have raised OutOfService, so handlers can get it twice.
        ''' </summary>
        Public Sub OnMonitoringStop() Handles service.MonitoringStop
            UnSubscribe()
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
        End Sub

        ''' <summary>
        ''' InService is raised here even if Subscribe did nothing because the listener was already
        ''' connected, or because it failed. Handlers can then see it twice or after a failed
        ''' subscribe.
        ''' </summary>
        Public Sub OnMonitor() Handles service.PhoneEventSubscribed
            Subscribe()
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.InService))
        End Sub

        ''' <summary>
        ''' Applies pushed supervision states to devices the same way Snapshot does, but skips
        ''' Nothing items. There is no status code to check.
        ''' </summary>
        Public Sub OnSupervisions(ByVal EvtSupervisions As SupervisionService.Supervision()) Handles service.OnSupervisions
            If EvtSupervisions IsNot Nothing Then
                For Each supervisionItem As SupervisionService.Supervision In EvtSupervisions
                    If supervisionItem IsNot Nothing Then
                        Dim b_found As Boolean = False
                        For Each dev As Device In m_site.Devices
                            ' Same number-only matching as Snapshot. Unknown numbers are added,
                            ' then given the item.
                            If dev.Number.Equals(supervisionItem.number) Then
                                dev.UpdateDevice(supervisionItem)
                                b_found = True
                                Exit For
                            End If
                        Next

                        If Not b_found Then
                            Dim dev As New Device("", "", supervisionItem.number, m_site)
                            m_site.Devices.AddDevice(dev)
                            dev.UpdateDevice(supervisionItem)
                        End If


                    End If
                Next

            End If
        End Sub

        ''' <summary>
        ''' Applies device changes by status. For example, on an empty site, {ADDED "200"} adds
        ''' device 200 and raises Added. Then {MODIFIED "300"} finds nothing, so it adds 300, which
        ''' raises Added, and then raises Modified. Statuses other than the three handled are
        ''' ignored.
        ''' </summary>
        Public Sub OnDevices(ByVal EvtDevices As SupervisionService.Device()) Handles service.OnDevices
            If EvtDevices IsNot Nothing Then
                For Each evtDevice As SupervisionService.Device In EvtDevices
                    Select Case evtDevice.status
                        Case SupervisionService.AlcDeviceStatus.ADDED
                            ' No lookup is done first, so an ADDED for a number already present
                            ' creates a second device with that number.
                            m_site.Devices.AddDevice(New Device("", "", evtDevice.number, m_site))

                        Case SupervisionService.AlcDeviceStatus.DELETED, SupervisionService.AlcDeviceStatus.MODIFIED
                            Dim b_found As Boolean = False
                            For Each dev As Device In m_site.Devices
                                If dev.Number.Equals(evtDevice.number) Then
                                    If evtDevice.status = SupervisionService.AlcDeviceStatus.DELETED Then
                                        ' RemoveDevice raises Deleted. The Exit For below stops
                                        ' the loop right away, so it never steps over the shifted
                                        ' list.
                                        m_site.Devices.RemoveDevice(dev)
                                    Else
                                        m_site.Devices.DoDeviceModified(New DeviceEventArgs(dev))
                                    End If

                                    b_found = True
                                    Exit For
                                End If
                            Next
                            ' A DELETED for an unknown number does nothing. A MODIFIED for an
                            ' unknown number creates the device first, so both Added and Modified
                            ' fire.
                            If Not b_found And evtDevice.status = SupervisionService.AlcDeviceStatus.MODIFIED Then
                                Dim dev As Device = New Device("", "", evtDevice.number, m_site)
                                m_site.Devices.AddDevice(dev)
                                m_site.Devices.DoDeviceModified(New DeviceEventArgs(dev))
                            End If

                    End Select
                Next
            End If
        End Sub
#End Region

    End Class
End Namespace

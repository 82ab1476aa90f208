' Polls the supervision web service for one site, turning connect and disconnect requests into
' Supervise and Unsupervise calls, and turning Synchronize results into changes on the site's
' device list. Connect and Disconnect only set the inherited events and wait. Supervise,
' UnSupervise and Synchronize make the service calls and set the matching completion events, the
' connection flag and ConnectionStatusChange notifications. Each call fetches the service session
' afresh from the supervision extension of the site's supervision manager. A session id cleared
' after status 55 makes the next Supervise log in again.
Option Explicit On 

Imports System.Net
Imports System.Threading
Imports System.Web.Services.Protocols
Imports AocCommon
Imports AocCommon.Telephony
Imports ValtaZa.SupervisionService

Namespace Supervision.Listeners
Public Class PoolingLocalListener
    Inherits PoolingListener
    Implements IListener

#Region "Declaration --------------------------------------------------------------"

    ' List of events which will be returned through the IListener
    Public Event ConnectionStatusChangeEventHandler As IListener.ConnectionStatusChangeEventHandlerEventHandler Implements IListener.ConnectionStatusChangeEventHandler

    ' List of internal variables
    Private service As XMLServices
    Private m_site As Site
    Private m_Hostname As String
    Private m_Port As String
    Private m_WebProxy As IWebProxy
    Private m_supervision As SupervisionManager
#End Region

#Region "Constructor - Destructor -------------------------------------------------"

    ''' <summary>
    ''' Reads the address, port and supervision manager from the site, so site must not be Nothing.
    ''' The worker thread starts before the constructor returns.
    ''' </summary>
    Public Sub New(ByVal site As Site, Optional ByVal proxy As IWebProxy = Nothing)
        MyBase.New()

        m_site = site
        m_Hostname = m_site.IPAddress
        m_Port = m_site.Port
        m_supervision = m_site.Supervision
        StartThread()
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' StopThread runs whether called from Dispose or a finalizer, and m_disposed keeps it from
    ''' running twice.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not m_disposed Then
            If disposing Then
            End If

            StopThread()
        End If

        m_disposed = True
    End Sub

#End Region

#Region "Class Functions ----------------------------------------------------------"

#Region "Connection and disconnection --------------------------------------------"

    ''' <summary>
    ''' Sets the connect request and clears any disconnect state, then polls in 100 ms slices. It
    ''' returns True once the connected event is set and False if a Disconnect call sets the
    ''' disconnect event in the meantime. If the worker thread is not alive, the loop ends and the
    ''' function returns the default False.
    ''' </summary>
    Public Function Connect() As Boolean Implements IListener.Connect
        m_EventConnect.Set()
        m_EventDisconnect.Reset()
        m_EventDisconnected.Reset()
        Do While m_WorkerThread.IsAlive()
            If WaitHandle.WaitAll(New ManualResetEvent() {m_EventConnected}, 100, True) Then
                Return True
            End If
            If WaitHandle.WaitAll(New ManualResetEvent() {m_EventDisconnect}, 100, True) Then
                Return False
            End If
        Loop
    End Function

    ''' <summary>
    ''' Runs only while not yet connected and only when the session has extension items. It sends an
    ''' Invoke with empty site and line arrays, logging in first if the session id is empty.
    ''' </summary>
    Public Overrides Sub Supervise()
        Dim responseSupervision As SuperviseResult = Nothing
        Try
            If Not m_bIsConnected AndAlso Not m_supervision Is Nothing AndAlso Not m_supervision.Session Is Nothing AndAlso m_supervision.Session.ExtensionItems.Count > 0 Then
                service = m_supervision.Session.ExtensionItems.Item(AocPhoneExtensions.SupervisionExtension).session

                If Not service Is Nothing Then
                    Dim requestSupervision As New Invoke
                    requestSupervision.sites = Array.CreateInstance(GetType(System.Int32), 0)
                    requestSupervision.sites.Initialize()
                    requestSupervision.lines = Array.CreateInstance(GetType(System.String), 0)
                    requestSupervision.lines.Initialize()

                    If service.SessionID.Length = 0 Then
                        service.Login()
                    End If

                    responseSupervision = service.Supervise(requestSupervision)

                    If Not responseSupervision Is Nothing Then
                        ' Status 0 means supervision started. Resetting the connect event ends the
                        ' pending request, and setting the connected event lets Connect return
                        ' True.
                        If responseSupervision.status.code = 0 Then
                            m_bIsConnected = True
                            m_EventConnected.Set()
                            m_EventConnect.Reset()
                            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.InService))
                        Else
                            Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.INFO, Category.SUPERVISION, "Supervision Listener Connect response error: Code " & responseSupervision.status.code.ToString() & " - Label " & responseSupervision.status.label)
                            ' Clearing the session id forces a new Login on the next attempt. The
                            ' connect event stays set, so the request remains pending.
                            If responseSupervision.status.code = 55 Then
                                service.SessionID = String.Empty
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' An exception only clears the flag and signals no event, so a waiting Connect keeps
            ' polling.
            m_bIsConnected = False
            Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.CRITIC, Category.RUNTIME, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of Connect. It sets the disconnect request, clears connect state and waits in 100 ms
    ''' slices for the disconnected event (True) or a new connect request (False).
    ''' </summary>
    Public Function Disconnect() As Boolean Implements IListener.Disconnect
        m_EventDisconnect.Set()
        m_EventConnect.Reset()
        m_EventConnected.Reset()
        Do While m_WorkerThread.IsAlive()
            If WaitHandle.WaitAll(New ManualResetEvent() {m_EventDisconnected}, 100, True) Then
                Return True
            End If
            If WaitHandle.WaitAll(New ManualResetEvent() {m_EventConnect}, 100, True) Then
                Return False
            End If
        Loop
    End Function

    ''' <summary>
    ''' Unlike Supervise, this does not check m_bIsConnected and is attempted whenever a session
    ''' with extensions exists.
    ''' </summary>
    Public Overrides Sub UnSupervise()
        Dim responseSupervision As SuperviseResult

        Try
            If Not m_supervision Is Nothing AndAlso Not m_supervision.Session Is Nothing AndAlso m_supervision.Session.ExtensionItems.Count > 0 Then
                service = m_supervision.Session.ExtensionItems.Item(AocPhoneExtensions.SupervisionExtension).session

                If Not service Is Nothing Then
                    Dim requestSupervision As New Invoke
                    requestSupervision.sites = Array.CreateInstance(GetType(System.Int32), 0)
                    requestSupervision.sites.Initialize()
                    requestSupervision.lines = Array.CreateInstance(GetType(System.String), 0)
                    requestSupervision.lines.Initialize()

                    responseSupervision = service.Unsupervise(requestSupervision)

                    ' Any response with a status counts as disconnected, including a non-zero
                    ' code, which is only logged. If the service is Nothing, no event is set and
                    ' Disconnect keeps waiting.
                    If Not responseSupervision Is Nothing AndAlso Not responseSupervision Is Nothing AndAlso Not responseSupervision.status Is Nothing Then
                        m_bIsConnected = False
                        m_EventDisconnected.Set()
                        m_EventDisconnect.Reset()
                        RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))

                        If responseSupervision.status.code <> 0 Then
                            Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.INFO, Category.SUPERVISION, "Supervision Listener Disconnect response error: Code " & responseSupervision.status.code.ToString() & " - Label " & responseSupervision.status.label)
                            If responseSupervision.status.code = 55 Then
                                service.SessionID = String.Empty
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' A failed call is still treated as a completed disconnect, so Disconnect returns True
            ' rather than waiting.
            Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.CRITIC, Category.RUNTIME, ex.ToString)
            m_bIsConnected = False
            m_EventDisconnected.Set()
            m_EventDisconnect.Reset()
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' Asks the service for changes with devStatus enabled. Device status entries are applied
    ''' first, then supervision entries, so a device added in the first pass can receive its
    ''' supervision data in the same call.
    ''' </summary>
    Protected Overrides Sub Synchronize()
        Dim responseSynchronize As SynchronizeResult = Nothing
        Dim request As Invoke
        Dim dev As Device
        Dim deviceFound As Boolean

        Try
            If Not m_site Is Nothing AndAlso Not m_supervision Is Nothing Then
                If (Not m_supervision.Session Is Nothing) Then
                    If m_supervision.Session.ExtensionItems.Count > 0 Then
                        service = m_supervision.Session.ExtensionItems.Item(AocPhoneExtensions.SupervisionExtension).session

                        If Not service Is Nothing Then
                            request = New Invoke
                            request.sites = Array.CreateInstance(GetType(System.Int32), 0)
                            request.sites.Initialize()
                            request.lines = Array.CreateInstance(GetType(System.String), 0)
                            request.lines.Initialize()
                            request.devStatusSpecified = True
                            request.devStatus = True

                            responseSynchronize = service.Synchronize(request)

                            If Not (responseSynchronize Is Nothing) Then
                                If Not responseSynchronize Is Nothing Then
                                    If responseSynchronize.status.code = 0 Then
                                        If Not responseSynchronize.Devices Is Nothing Then
                                            For Each d_update As SupervisionService.Device In responseSynchronize.Devices
                                                Select Case d_update.status
                                                    Case AlcDeviceStatus.ADDED
                                                        ' ADDED entries create a device with empty first two
                                                        ' arguments and the reported number, without
                                                        ' checking for an existing device of that number.
                                                        m_site.Devices.AddDevice(New Device("", "", d_update.number, m_site))
                                                    ' Only the first device with a matching number is
                                                    ' affected. A DELETED number that is not found is
                                                    ' ignored.
                                                    Case AlcDeviceStatus.DELETED, AlcDeviceStatus.MODIFIED
                                                        deviceFound = False
                                                        For Each dev In m_site.Devices
                                                            If dev.Number.Equals(d_update.number) Then
                                                                If d_update.status = AlcDeviceStatus.DELETED Then
                                                                    ' Exit For follows right after the removal, so the
                                                                    ' enumeration does not continue over the changed
                                                                    ' collection.
                                                                    m_site.Devices.RemoveDevice(dev)
                                                                Else
                                                                    m_site.Devices.DoDeviceModified(New DeviceEventArgs(dev))
                                                                End If
                                                                deviceFound = True
                                                                Exit For
                                                            End If
                                                        Next
                                                        ' A MODIFIED number with no matching device is added
                                                        ' and then reported as modified. Each such entry
                                                        ' raises one modified notification, just as a found
                                                        ' device does.
                                                        If deviceFound = False And d_update.status = AlcDeviceStatus.MODIFIED Then
                                                            ' If the device has not been found and its status is changed
                                                            ' then the device is inserted into the site
                                                            Dim modDevice As New Device("", "", d_update.number, m_site)

                                                            m_site.Devices.AddDevice(modDevice)
                                                            ' In this case when an user is modified too
                                                            ' it should be notified about this change
                                                            m_site.Devices.DoDeviceModified(New DeviceEventArgs(modDevice))
                                                        End If
                                                End Select
                                            Next
                                        End If

                                        ' Supervision entries update matching devices by number.
                                        ' An unknown number gets a new device, which is then given
                                        ' this entry.
                                        If Not responseSynchronize.supervisions Is Nothing Then
                                            For Each supervisionItem As SupervisionService.Supervision In responseSynchronize.supervisions
                                                deviceFound = False
                                                For Each dev In m_site.Devices
                                                    If dev.Number.Equals(supervisionItem.number) Then
                                                        dev.UpdateDevice(supervisionItem)
                                                        deviceFound = True
                                                        Exit For
                                                    End If
                                                Next

                                                ' If the device is not in the swithcboard model
                                                ' then a new device is created and added in the site
                                                If deviceFound = False Then
                                                    ' The device is added to the site before
                                                    ' UpdateDevice runs, so it is already in the
                                                    ' collection when its supervision data is applied.
                                                    dev = New Device("", "", supervisionItem.number, m_site)
                                                    m_site.Devices.AddDevice(dev)
                                                    dev.UpdateDevice(supervisionItem)
                                                End If
                                            Next
                                        End If
                                    ElseIf responseSynchronize.status.code = 55 Then
                                        ' Status 55 drops the connection, sets the connect event
                                        ' so the worker requests supervision again, and clears the
                                        ' session id so that request logs in first.
                                        Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.INFO, Category.SUPERVISION, "Supervision Listener Synchronize response error: Code " & responseSynchronize.status.code.ToString() & " - Label " & responseSynchronize.status.label)
                                        m_bIsConnected = False
                                        m_EventConnect.Set()
                                        If responseSynchronize.status.code = 55 Then
                                            service.SessionID = String.Empty
                                        End If
                                    Else
                                        ' Other error codes also drop the connection and request a
                                        ' reconnect, but they keep the current session id.
                                        Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.INFO, Category.SUPERVISION, "Supervision Listener Synchronize response error: Code " & responseSynchronize.status.code.ToString() & " - Label " & responseSynchronize.status.label)
                                        m_bIsConnected = False
                                        m_EventConnect.Set()
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are only logged. The connection flag and events are left as they were, so
            ' synchronization is tried again on a later pass.
            Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.CRITIC, Category.RUNTIME, ex.ToString)
        End Try
    End Sub

#End Region

End Class
End Namespace

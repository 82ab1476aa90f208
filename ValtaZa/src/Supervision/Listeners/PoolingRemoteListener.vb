Option Strict On
Option Explicit On 

Imports System.Threading
Imports ValtaZa.AppService
Imports ValtaZa.SupervisionService
Imports System.Net
Imports ValtaZa.Configuration
Imports System.Web.Services.Protocols
Imports ValtaZa.Web
Imports AocCommon

Namespace Supervision.Listeners
''' <summary>
''' Keeps one remote site under supervision through two SOAP proxies: one for login and logout, and
''' one for supervise, synchronize and unsupervise. Connect and Disconnect only set or reset the
''' shared ManualResetEvents and then poll for the answering event. The overridden Supervise,
''' UnSupervise and Synchronize do the service calls, set the answering events and raise
''' ConnectionStatusChangeEventHandler. m_bIsConnected and m_SessionID tie these steps together.
''' </summary>
Public Class PoolingRemoteListener
    Inherits PoolingListener
    Implements IListener

#Region " Private Member(s) "

    ''' <summary>
    ''' Raised with InService after a successful supervise and after every successful synchronize,
    ''' even one with no changes. Raised with OutOfService whenever a call fails or an unsupervise
    ''' completes.
    ''' </summary>
    Event ConnectionStatusChangeEventHandler(ByVal sender As Object, ByVal e As ConnectionStatusEventArgs) Implements IListener.ConnectionStatusChangeEventHandler

    Private m_xmlApp As XmlAppService
    ''' <summary>
    ''' Built through RetryProxy.CreateProxy, while m_xmlApp is created directly, so only the
    ''' supervision calls go through that factory.
    ''' </summary>
    Private m_xmlSupervision As XmlSupervisionService
    ''' <summary>
    ''' Filled from a successful loginFromApp and sent with every supervision call and with logout;
    ''' UnSupervise sets it back to "0" on every path that ends the session.
    ''' </summary>
    Private m_SessionID As String
    Private m_site As Site

    ''' <summary>
    ''' Copied from the site once in the constructor, so SetAddress keeps using these values even if
    ''' the site's address or port changes later.
    ''' </summary>
    Private m_Hostname As String
    Private m_Port As String

    ''' <summary>
    ''' May be Nothing; it is assigned as-is to both service proxies.
    ''' </summary>
    Private m_WebProxy As IWebProxy

#End Region


#Region " Constructor "

    ''' <summary>
    ''' Every field is set and both proxies are configured before StartThread, so nothing else in
    ''' the class starts working on a half-built listener.
    ''' </summary>
    Public Sub New(ByVal site As Site, Optional ByVal proxy As IWebProxy = Nothing)

        m_site = site
        m_WebProxy = proxy

        m_Hostname = m_site.IPAddress
        m_Port = m_site.Port

        '=================== Set SSL Certificate policy ============================
        ServicePointManager.CertificatePolicy = New CertificateValidation
        ' With Expect100Continue off, a POST sends its body at once instead of first waiting for a
        ' 100-Continue reply; with Nagle off, small SOAP requests are not held back to be merged
        ' with others.
        ServicePointManager.Expect100Continue = False
        ServicePointManager.UseNagleAlgorithm = False
        '==========================================================================

        'create a new instance of the XML Application Proxy
        'makes the procedure calls on the XML Application Proxy
        m_xmlApp = New XmlAppService

        'create a new instance of the XML Supervision  Proxy
        'makes the procedure calls on the XML Supervision Proxy
        m_xmlSupervision = DirectCast(RetryProxy.CreateProxy(GetType(XmlSupervisionService)), XmlSupervisionService)

        m_xmlApp.Proxy = m_WebProxy
        m_xmlSupervision.Proxy = m_WebProxy

        ' Giving each proxy the site name as its connection group keeps this site's pooled
        ' connections apart from those of other sites.
        m_xmlApp.ConnectionGroupName = m_site.Name
        m_xmlSupervision.ConnectionGroupName = m_site.Name

        StartThread()

    End Sub

#End Region

#Region " Dispose "

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Uses m_disposed from the base class, so StopThread runs only on the first call, whether it
    ''' comes from here or from the base.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If (Not MyBase.m_disposed) Then
            StopThread()
        End If
        MyBase.m_disposed = True
    End Sub

#End Region

    ''' <summary>
    ''' Returns True once Supervise sets m_EventConnected. Returns False if a Disconnect call sets
    ''' m_EventDisconnect first. If the worker thread is no longer alive, the loop ends and the
    ''' function returns Boolean's default, False. While the thread lives and neither event is set,
    ''' the caller keeps waiting.
    ''' </summary>
    Public Function Connect() As Boolean Implements IListener.Connect

        ' m_EventDisconnected is cleared here too, so a stale signal from an earlier disconnect
        ' cannot be mistaken for the current state.
        m_EventConnect.Set()
        m_EventDisconnect.Reset()
        m_EventDisconnected.Reset()

        While (m_WorkerThread.IsAlive)
            ' A one-element WaitAll with a 100 ms timeout acts as a timed wait on that single
            ' event, letting the loop check both outcomes and the thread's liveness about every
            ' 100 ms.
            If ManualResetEvent.WaitAll(New ManualResetEvent() {m_EventConnected}, 100, True) Then
                Return True
            ElseIf ManualResetEvent.WaitAll(New ManualResetEvent() {m_EventDisconnect}, 100, True) Then
                Return False
            End If
        End While
    End Function

#Region "Supervise"

    ''' <summary>
    ''' Does nothing once m_bIsConnected is True. On a failed attempt the flag stays False, so a
    ''' later call repeats the whole login and supervise sequence.
    ''' </summary>
    Public Overrides Sub Supervise()
        Try
            Dim Result As AlcLogonResult

            If (m_bIsConnected = True) Then
                Return
            End If

            Dim myLoginFromApp As AppLogin = New AppLogin

            ' The URLs are rebuilt on every attempt from the cached host and port. Each SetAddress
            ' call writes to the log, so each attempt logs twice.
            m_xmlApp.Url = SetAddress() + "XmlApp"
            m_xmlSupervision.Url = SetAddress() + "XmlSupervision"

            myLoginFromApp.applicationId = "OXOWebServices"

            myLoginFromApp.lineNumber = "100"
            ' Uses the number of the first listed device as the login line, and "100" when there
            ' are no devices. With an empty list, this attempt still uses "100", and
            ' UpdateDeviceList refreshes the list for later attempts.
            If (m_site IsNot Nothing) AndAlso (m_site.Devices IsNot Nothing) Then
                If (m_site.Devices.Count > 0) Then
                    myLoginFromApp.lineNumber = m_site.Devices.GetDevices()(0).Number
                Else
                    m_site.UpdateDeviceList()
                End If
            End If


            myLoginFromApp.CompetingSession = True
            Result = m_xmlApp.loginFromApp(myLoginFromApp)

            If (Result IsNot Nothing) Then
                If (Result.status IsNot Nothing) Then
                    ' Only code 0 leads to the supervise call. Code 5 refreshes devices. Every
                    ' other code is only logged, and in all of these cases the listener stays
                    ' unconnected.
                    Select Case (Result.status.code)
                        Case 0
                            m_SessionID = Result.sessionId

                            Dim supervisioninvoke As Invoke = New Invoke
                            supervisioninvoke.sessionId = m_SessionID
                            ' Empty arrays rather than Nothing are given for sites and lines, so
                            ' the request carries empty lists; the same request shape is built in
                            ' UnSupervise and Synchronize.
                            supervisioninvoke.sites = CType(Array.CreateInstance(GetType(Int32), 0), Int32())
                            supervisioninvoke.sites.Initialize()
                            supervisioninvoke.lines = CType(Array.CreateInstance(GetType(String), 0), String())
                            supervisioninvoke.lines.Initialize()

                            Dim supervisionResult As SuperviseResult = m_xmlSupervision.supervise(supervisioninvoke)

                            If (supervisionResult IsNot Nothing) Then
                                If (supervisionResult.status.code = 0) Then
                                    ' The connected flag is set before m_EventConnected, so a
                                    ' Connect caller woken by the event already sees
                                    ' m_bIsConnected as True. m_EventConnect is then cleared so
                                    ' the request is not taken as still pending.
                                    m_bIsConnected = True
                                    m_EventConnected.Set()
                                    m_EventConnect.Reset()
                                    RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.InService))
                                Else
                                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Supervision Listener Connect response error: Code " + supervisionResult.status.code.ToString + " - Label " + supervisionResult.status.label + " - Site Name:" + m_site.Name + "/ IP:" + m_site.IPAddress)
                                End If
                            End If
                        ' Only the device list is refreshed here. m_bIsConnected stays False and
                        ' m_EventConnected is not set.
                        Case 5
                            ' If the session is already supervised, means this is not the first time; We want to
                            ' re-run this again in case the site has building with more than 1 logical site.
                            m_site.UpdateDeviceList()
                        Case Else
                            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Supervision Listener Connect LoginFromApp response error: Code " + Result.status.code.ToString + " - Label " + Result.status.label + " - Site Name:" + m_site.Name + "/ IP:" + m_site.IPAddress)
                    End Select
                Else
                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "LoginFromApp empty result status")
                End If
            Else
                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "LoginFromApp empty result")
            End If

        Catch ex As WebException
            ' Network failures only flip the state and raise OutOfService without logging. All
            ' other exceptions below are also logged at Critical severity.
            m_bIsConnected = False
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
        Catch ex As Exception
            m_bIsConnected = False
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Critical, [Category].Unknown, ex.ToString)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Mirror of Connect. Returns True once UnSupervise sets m_EventDisconnected, and False if a
    ''' new Connect sets m_EventConnect first or the worker thread has stopped.
    ''' </summary>
    Public Function Disconnect() As Boolean Implements IListener.Disconnect

        m_EventDisconnect.Set()
        m_EventConnect.Reset()
        m_EventConnected.Reset()

        While (m_WorkerThread.IsAlive)
            If ManualResetEvent.WaitAll(New ManualResetEvent() {m_EventDisconnected}, 100, True) Then
                Return True
            ElseIf ManualResetEvent.WaitAll(New ManualResetEvent() {m_EventConnect}, 100, True) Then
                Return False
            End If
        End While
    End Function

#Region "UnSupervise"
    ''' <summary>
    ''' Unsupervises with the current session and, only when that returns code 0, logs out. Any
    ''' result with a status, or any exception, resets the session to "0", sets m_EventDisconnected
    ''' for Disconnect and raises OutOfService. A Nothing result returns early and changes none of
    ''' that state.
    ''' </summary>
    Public Overrides Sub UnSupervise()
        Try
            Dim supervisionResult As SuperviseResult

            Dim supervisioninvoke As Invoke = New Invoke
            supervisioninvoke.sessionId = m_SessionID
            supervisioninvoke.sites = CType(Array.CreateInstance(GetType(Int32), 0), Int32())
            supervisioninvoke.sites.Initialize()
            supervisioninvoke.lines = CType(Array.CreateInstance(GetType(String), 0), String())
            supervisioninvoke.lines.Initialize()

            supervisionResult = m_xmlSupervision.unsupervise(supervisioninvoke)

            ' Leaving here skips the event updates, so a waiting Disconnect keeps polling until
            ' m_EventConnect is set or the thread ends.
            If (supervisionResult Is Nothing) Then
                Return
            End If
            If (supervisionResult Is Nothing) Then
                Return
            End If
            If (supervisionResult.status IsNot Nothing) Then
                If (supervisionResult.status.code = 0) Then

                    Dim logoutResult As AppService.AlcStatus = New AppService.AlcStatus

                    ' The logout status is checked only to log a non-zero code; the listener is
                    ' treated as disconnected whatever logout returns.
                    logoutResult = m_xmlApp.logout(m_SessionID)

                    ' CStr(0) gives the string "0", which is the value the session id holds
                    ' between sessions.
                    m_SessionID = CStr(0)
                    m_EventDisconnected.Set()
                    m_EventDisconnect.Reset()

                    If (logoutResult.code <> 0) Then
                        Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Supervision Listener Disconnect from App response error: Code " + logoutResult.code.ToString + " - Label " + logoutResult.label + " - Site Name:" + m_site.Name + "/ IP:" + m_site.IPAddress)
                    End If
                Else
                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Supervision Listener Disconnect response error: Code " + supervisionResult.status.code.ToString + " - Label " + supervisionResult.status.label + " - Site Name:" + m_site.Name + "/ IP:" + m_site.IPAddress)

                    m_SessionID = CStr(0)
                    m_EventDisconnected.Set()
                    m_EventDisconnect.Reset()
                End If
            Else
                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Supervision Listener Disconnect empty result status - Site Name:" + m_site.Name + "/ IP:" + m_site.IPAddress)

                m_SessionID = CStr(0)
                m_EventDisconnected.Set()
                m_EventDisconnect.Reset()
            End If
            ' Reached by all three paths that had a result, so the flag is cleared whether
            ' unsupervise succeeded or not.
            m_bIsConnected = False

            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))

        Catch ex As WebException
            ' Same reset as the normal path, so Disconnect is released even when the site cannot
            ' be reached.
            m_SessionID = CStr(0)
            m_bIsConnected = False
            m_EventDisconnected.Set()
            m_EventDisconnect.Reset()
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
        Catch ex As Exception
            m_SessionID = CStr(0)
            m_bIsConnected = False
            m_EventDisconnected.Set()
            m_EventDisconnect.Reset()
            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Critical, [Category].Unknown, ex.ToString)
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
        End Try
    End Sub
#End Region

#Region "Synchronize"
    ''' <summary>
    ''' Fetches changes since the last call and applies them to m_site.Devices. Device add, delete
    ''' and modify entries come first, then supervision states. Any non-zero code or exception
    ''' clears m_bIsConnected and sets m_EventConnect, which lets Supervise log in again. Nothing
    ''' happens when the site or proxy is Nothing.
    ''' </summary>
    Protected Overrides Sub Synchronize()
        Try
            If (m_site IsNot Nothing) AndAlso (m_xmlSupervision IsNot Nothing) Then
                Dim supervisioninvoke As Invoke = New Invoke
                supervisioninvoke.sessionId = m_SessionID
                supervisioninvoke.sites = CType(Array.CreateInstance(GetType(Int32), 0), Int32())
                supervisioninvoke.sites.Initialize()
                supervisioninvoke.lines = CType(Array.CreateInstance(GetType(String), 0), String())
                supervisioninvoke.lines.Initialize()

                Dim synchronizeResult As SynchronizeResult = m_xmlSupervision.synchronize(supervisioninvoke)

                If (synchronizeResult IsNot Nothing) Then
                    If (synchronizeResult IsNot Nothing) Then
                        If (synchronizeResult.status.code = 0) Then

                            If (synchronizeResult.Devices IsNot Nothing) Then
                                For Each supervisionDev As SupervisionService.Device In synchronizeResult.Devices
                                    Select Case supervisionDev.status
                                        Case SupervisionService.AlcDeviceStatus.ADDED
                                            ' An ADDED entry creates a new Device without checking
                                            ' for an existing one with the same number.
                                            m_site.Devices.AddDevice(New Device("", "", supervisionDev.number, m_site))
                                        Case SupervisionService.AlcDeviceStatus.DELETED, SupervisionService.AlcDeviceStatus.MODIFIED
                                            Dim foundDevice As Boolean = False
                                            ' Devices are matched by their number string. Exit For
                                            ' runs right after RemoveDevice, so the loop never
                                            ' goes on over the changed collection.
                                            For Each lanralinDev As Device In m_site.Devices
                                                If lanralinDev.Number.Equals(supervisionDev.number) Then
                                                    If supervisionDev.status = SupervisionService.AlcDeviceStatus.DELETED Then
                                                        m_site.Devices.RemoveDevice(lanralinDev)
                                                    Else
                                                        m_site.Devices.DoDeviceModified(New DeviceEventArgs(lanralinDev))
                                                    End If
                                                    foundDevice = True
                                                    Exit For
                                                End If
                                            Next
                                            ' Example: MODIFIED for number "205" that is not in
                                            ' the list adds a device for "205" and raises a
                                            ' modified event for it, while DELETED for an unknown
                                            ' number is ignored.
                                            If Not foundDevice And supervisionDev.status = SupervisionService.AlcDeviceStatus.MODIFIED Then
                                                Dim newDevice As New Device("", "", supervisionDev.number, m_site)
                                                m_site.Devices.AddDevice(newDevice)
                                                m_site.Devices.DoDeviceModified(New DeviceEventArgs(newDevice))
                                            End If
                                    End Select
                                Next
                            End If

                            If (synchronizeResult.supervisions IsNot Nothing) Then
                                ' Each supervision entry updates the device with the same number;
                                ' an unknown number gets a new Device first, which is then
                                ' updated.
                                For Each supervisionDev As ValtaZa.SupervisionService.Supervision In synchronizeResult.supervisions
                                    Dim foundDevice As Boolean = False
                                    For Each lanralinDev As Device In m_site.Devices
                                        If lanralinDev.Number.Equals(supervisionDev.number) Then
                                            lanralinDev.UpdateDevice(supervisionDev)
                                            foundDevice = True
                                            Exit For
                                        End If
                                    Next
                                    If Not foundDevice Then
                                        Dim newDevice As New Device("", "", supervisionDev.number, m_site)
                                        m_site.Devices.AddDevice(newDevice)
                                        newDevice.UpdateDevice(supervisionDev)
                                    End If
                                Next
                            End If

                            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.InService))
                        Else
                            ' Code 55 and every other non-zero code do the same thing, forcing a
                            ' reconnect and raising OutOfService; the only difference is whether
                            ' the log entry is written before or after the state change.
                            If (synchronizeResult.status.code = 55) Then
                                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Supervision Listener Synchronize response error: Code " + synchronizeResult.status.code.ToString + " - Label " + synchronizeResult.status.label + " - Site Name:" + m_site.Name + "/ IP:" + m_site.IPAddress)
                                ' Start a reconnect
                                m_bIsConnected = False
                                m_EventConnect.Set()
                                RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
                            Else ' Any other issue on that level should restart the thread and redo the whole process
                                m_bIsConnected = False
                                m_EventConnect.Set()
                                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Supervision Listener Synchronize response error: Code " + synchronizeResult.status.code.ToString + " - Label " + synchronizeResult.status.label + " - Site Name:" + m_site.Name + "/ IP:" + m_site.IPAddress)
                                RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
                            End If
                        End If
                    End If
                End If
                Return
            End If

        Catch ex As WebException
            ' As in Supervise, network failures are not logged; other exceptions are logged at
            ' Critical.
            m_bIsConnected = False
            m_EventConnect.Set()
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
        Catch ex As Exception
            m_bIsConnected = False
            m_EventConnect.Set()
            RaiseEvent ConnectionStatusChangeEventHandler(Me, New ConnectionStatusEventArgs(ConnectionStatus.OutOfService))
            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Critical, [Category].Unknown, ex.ToString)
        End Try
    End Sub
#End Region

#Region "Helpers"
    Protected Const Http As String = "http://"
    Protected Const Https As String = "https://"
    Protected Const BaseAddress As String = "/services/"
    ''' <summary>
    ''' Resolves to "/services/xmlsrv/services/"; callers add "XmlApp" or "XmlSupervision" after it.
    ''' </summary>
    Protected Const FrameworkBaseAddress As String = BaseAddress + "xmlsrv/services/"
    Protected Const ConventionalHttpPort As String = ":80"
    Protected Const DirectPort As String = ":8892"

    Private Function SetAddress() As String
        Dim tAddress As String = ""

        If m_Port.Equals("80") Then
            tAddress = Listeners.PoolingRemoteListener.Http + m_Hostname + Listeners.PoolingRemoteListener.FrameworkBaseAddress
        ElseIf m_Port.Equals("0") Or (m_Port.Length = 0) Then ' Equal 0 is legacy info..
            tAddress = Listeners.PoolingRemoteListener.Https + m_Hostname + Listeners.PoolingRemoteListener.FrameworkBaseAddress
        Else
            If m_Port.EndsWith("443") Then
                tAddress = Listeners.PoolingRemoteListener.Https + m_Hostname + ":" + m_Port + Listeners.PoolingRemoteListener.FrameworkBaseAddress
            Else
                tAddress = Listeners.PoolingRemoteListener.Http + m_Hostname + ":" + m_Port + Listeners.PoolingRemoteListener.FrameworkBaseAddress
            End If
        End If

        Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, [Category].Exceptions, "Using URL: " + tAddress)
        Return tAddress
    End Function
#End Region

End Class
End Namespace

' Runs a worker loop that handles at most one listener request per pass and paces passes to about
' one second. Each pass checks the stop event first, then disconnect, then connect, and otherwise
' synchronizes while the loop considers itself connected. None of the shared events are reset
' here, so a pending request repeats each pass until the listener's own methods reset it. On stop,
' the loop sets the stopped event and calls the thread-finished delegate.
Option Explicit On 

Imports System.Threading
Imports AocCommon

Namespace Supervision.Listeners
Public Class SynchronizeProcess

#Region "Declarations -------------------------------------------------------------"

    Private m_EventStop As ManualResetEvent
    Private m_EventStopped As ManualResetEvent
    Private m_EventConnect As ManualResetEvent
    Private m_EventDisconnect As ManualResetEvent
    Private m_EventTimer As ManualResetEvent

    Private m_Listener As Listeners.PoolingListener

#End Region

#Region "Constructors and destructors ---------------------------------------------"

    Public Sub New(ByVal StopThreadEvent As ManualResetEvent, ByVal StoppedThreadEvent As ManualResetEvent, ByVal ConnectEvent As ManualResetEvent, ByVal DisconnectEvent As ManualResetEvent, ByVal Listener As Listeners.PoolingListener)
        MyBase.New()

        m_EventStop = StopThreadEvent
        m_EventStopped = StoppedThreadEvent
        m_EventConnect = ConnectEvent
        m_EventDisconnect = DisconnectEvent
        ' This event is never set in the class, so waiting on it works purely as a delay.
        m_EventTimer = New ManualResetEvent(False)

        m_Listener = Listener
    End Sub
#End Region

#Region "Class Functions ----------------------------------------------------------"

    Public Sub Run()
        Dim timerStart As Date
        Dim timerStop As Date
        Dim elapsed As TimeSpan
        Dim elapsedMs As Integer = 0
        Dim bConnected As Boolean = False

        Do While True
            timerStart = Date.Now

            If m_EventStop.WaitOne(0, True) Then
                m_EventStopped.Set()
                Exit Do
            End If

            ' Disconnect is tested before connect, so when both events are set, the disconnect
            ' request wins.
            If m_EventDisconnect.WaitOne(0, True) Then
                Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.INFO, Category.SUPERVISION, "Listener Disconnect Request")

                m_Listener.m_DelegateUnSupervise()

                bConnected = False
            ElseIf m_EventConnect.WaitOne(0, True) Then
                Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.INFO, Category.SUPERVISION, "Listener Connect Request")

                m_Listener.m_DelegateSupervise()

                ' The flag follows the request, not its result, so synchronization starts on the
                ' next idle pass even if supervision failed.
                bConnected = True
            Else
                ' Synchronizes the contact list only when the connection is active
                If bConnected = True Then
                    m_Listener.m_DelegateSynchronize()
                End If
            End If

            timerStop = Date.Now
            elapsed = timerStop.Subtract(timerStart)
            elapsedMs = CInt(elapsed.TotalMilliseconds)

            ' Log greater than one second
            If elapsedMs > 1000 Then
                Log_const.MyGLog.Add(Assembly.ValtaZaServer, Severity.INFO, Category.SUPERVISION, "Listener request done in " & elapsedMs.ToString() & " milliseconds!")
            Else
                ' Pads each pass to about one second. For example, a 300 ms pass waits 700 ms,
                ' while a pass over 1000 ms is logged and the next pass starts at once.
                m_EventTimer.WaitOne(1000 - elapsedMs, True)
            End If
        Loop

        m_Listener.m_DelegateThreadFinished()
    End Sub
#End Region

End Class
End Namespace

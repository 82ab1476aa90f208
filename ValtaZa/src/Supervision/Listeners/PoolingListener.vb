Imports System.Threading

Namespace Supervision.Listeners

    ''' <summary>
    ''' Abstract class that represents a generic user pooling listener. It must be overriden in subclasses to provide pooling implementation.
    ''' </summary>
    ''' <remarks>In subclasses
    ''' <list type="bullet">
    ''' <item>implement the abstract methods <see cref="PoolingListener.Supervise"/>, <see cref="PoolingListener.Synchronize"/> and <see cref="PoolingListener.UnSupervise"/>,</item>
    ''' <item>update the number of users when synchronization occurs, using UpdateNumUsers() and </item>
    ''' <item>update the supervised list, when synchronization occurs, using UpdateListSupervised().</item>
    ''' </list>
    ''' </remarks>
    Public MustInherit Class PoolingListener
        ''' <summary>
        ''' Visual Basic allows RaiseEvent for this event only inside this class, not in subclasses.
        ''' </summary>
        Public Event UserUpdate(ByVal sender As Object, ByVal e As UserUpdateEventArgs)
        'supervise thread
        Public m_DelegateSynchronize As DelegateSynchronize
        Public m_DelegateThreadFinished As DelegateThreadFinished
        Public m_DelegateSupervise As DelegateSupervise
        Public m_DelegateUnSupervise As DelegateUnSupervise
        'Thread related events
        Protected m_EventStopThread As ManualResetEvent
        Protected m_EventThreadStopped As ManualResetEvent
        'Connecting related events
        Protected m_EventConnect As ManualResetEvent
        Protected m_EventConnected As ManualResetEvent
        'Disconnecting related events
        Protected m_EventDisconnect As ManualResetEvent
        Protected m_EventDisconnected As ManualResetEvent
        'Thread related variables
        Protected m_WorkerThread As Thread

        'Connection status
        Protected m_bIsConnected As Boolean = False

        Protected m_disposed As Boolean = False

        ''' <summary>
        ''' Subclasses release their resources here and use m_disposed so a second call does
        ''' nothing.
        ''' </summary>
        Protected MustOverride Sub Dispose(ByVal disposing As Boolean)

        Sub New()
        End Sub

        ''' <summary>
        ''' Used by the user interface to request the supervision of all users
        ''' </summary>
        ''' <remarks>
        ''' All the users are added to the supervised users list. As soon as an event arrives for one of them, an event is triggered on the User Interface via the <seealso cref="UserUpdate"/> event
        ''' </remarks>
        Public MustOverride Sub Supervise()

        ''' <summary>
        ''' Sub which does the synchronization itself. It must be implemented in the Pooling dispatcher class
        ''' </summary>
        ''' <remarks>
        ''' If a thread is used for connection, it should finish with this sub
        ''' </remarks>
        Protected MustOverride Sub Synchronize()

        ''' <summary>
        ''' Used by the user interface to stop the supervision
        ''' </summary>
        ''' <remarks>
        ''' All the users are removed from the supervised users list.  As soon as an event arrives for one of them, an event is NOT triggered on the User Interface via the <see cref="UserUpdate"/> event
        ''' </remarks>
        Public MustOverride Sub UnSupervise()

        'Traitement du supervise

        Sub StartSynchonize()
            ' Creates the Delegates supervise and unsupervise
            m_DelegateThreadFinished = New DelegateThreadFinished(AddressOf ThreadFinished)
            ' These delegates are bound to Me, so invoking them runs the subclass overrides.
            m_DelegateSynchronize = New DelegateSynchronize(AddressOf Synchronize)
            m_DelegateSupervise = New DelegateSupervise(AddressOf Supervise)
            m_DelegateUnSupervise = New DelegateUnSupervise(AddressOf UnSupervise)
            'Creates events
            m_EventStopThread = New ManualResetEvent(False)
            m_EventThreadStopped = New ManualResetEvent(False)

            m_EventConnect = New ManualResetEvent(False)
            m_EventConnected = New ManualResetEvent(False)

            m_EventDisconnect = New ManualResetEvent(False)
            m_EventDisconnected = New ManualResetEvent(False)
        End Sub

        ''' <summary>
        ''' Lauches the thread which will do the synchronization. The thread function is <see cref="WorkerThreadFunction"/>
        ''' </summary>
        Sub StartThread()
            ' This must run before the thread is created, because WorkerThreadFunction hands these
            ' events to SynchronizeProcess. Each call replaces the previous delegates and events
            ' with new ones.
            StartSynchonize()

            m_EventStopThread.Reset()
            m_EventThreadStopped.Reset()
            m_WorkerThread = New Thread(AddressOf WorkerThreadFunction)
            m_WorkerThread.Name = "Supervision Synchronize Thread"
            m_WorkerThread.Start()
        End Sub

        ''' <summary>
        ''' Called when the synchronization is finished
        ''' </summary>
        Private Shared Sub ThreadFinished()
        End Sub

        ''' <summary>
        ''' This sub is used to stop the supervision thread
        ''' </summary>
        ''' <remarks>
        ''' In the thread function <see cref="WorkerThreadFunction"/>
        ''' <list type="bullet">
        ''' <item>check the events regularly</item>
        ''' <item>if the <paramref name="m_EventStopThread"/> event is set (<c>.set()</c>), you should stop (e.g. Abort the thread)</item>
        ''' <item>once the thread is aborted, set the <paramref name="m_EventThreadStopped"/> event to notify that the thread has been aborted</item>
        ''' </list>
        ''' </remarks>
        Protected Sub StopThread()
            ' Does nothing when no thread was started or the worker has already ended, so repeated
            ' calls are harmless.
            If Not (m_WorkerThread Is Nothing) AndAlso m_WorkerThread.IsAlive Then
                m_EventStopThread.Set()

                ' This blocks the caller with no overall timeout. The loop ends when the worker
                ' thread ends, or when m_EventThreadStopped is set within one of the 100 ms waits.
                While m_WorkerThread.IsAlive
                    Dim events(0) As ManualResetEvent
                    events(0) = m_EventThreadStopped

                    If (WaitHandle.WaitAll(events, 100, True)) Then
                        Exit While
                    End If
                End While
            End If
        End Sub

        ''' <summary>
        ''' The thread function, which excetutes the <see cref="SynchronizeProcess.Run"/> function of the class <see cref="SynchronizeProcess"/>
        ''' </summary>
        Protected Sub WorkerThreadFunction()
            ' Only the stop, stopped, connect and disconnect events are handed to the process;
            ' m_EventConnected and m_EventDisconnected stay with this class.
            Dim Sync As New SynchronizeProcess(m_EventStopThread, m_EventThreadStopped, m_EventConnect, m_EventDisconnect, Me)
            ' The worker thread ends when Run returns, which is what ends the IsAlive loop in
            ' StopThread.
            Call Sync.Run()
        End Sub

    End Class

End Namespace

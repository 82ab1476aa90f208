' Keeps the sites under supervision in an ArrayList, announces additions and removals through
' events, and starts connection or disconnection of sites on thread-pool threads. The list is
' filled and pruned by handlers for the node added and node deleted events of the central services
' object, which is taken from the SupervisionManager at construction. Enumeration, lookup by GUID
' and the Connect overloads all walk the live list, while GetSites hands out a copy. Connect and
' Disconnect only queue work, so their result means a task was scheduled, not that a site is
' connected.
Imports AocCommon.Telephony.CTI
Imports aocCS
Imports aocCSBase
Imports System.Threading
Imports AocCommon
Imports AocCommon.Telephony.CTI.Connection

Namespace Supervision

    ''' <summary>
    '''   Set of Sites Implementation
    ''' </summary>
    ''' <remarks></remarks>
    Public Class SiteCollection
        Implements IEnumerable
        Public Event Added(ByVal sender As Object, ByVal e As SiteEventArgs)
        Public Event Modified(ByVal sender As Object, ByVal e As SiteEventArgs)
        Public Event Deleted(ByVal sender As Object, ByVal e As SiteEventArgs)
        ''' <summary>
        ''' Declared WithEvents, so assigning the property hooks the node added and node deleted
        ''' handlers below to the new instance.
        ''' </summary>
        Private WithEvents m_AocCS As AocCS.CaocCentralServices
        Private m_Site As ArrayList = New ArrayList
        ''' <summary>
        ''' Last count reported by the Count property, used only to decide when to log a change.
        ''' </summary>
        Private m_Count As Integer
        Private m_supervision As SupervisionManager
        ''' <summary>
        ''' Reads the live m_Site list on each call without any change check, so adding or removing
        ''' sites during a For Each can skip or repeat items. Code that changes the collection while
        ''' looping should iterate GetSites instead.
        ''' </summary>
        Private Class SiteEnumerator
            Implements IEnumerator
            Private m_Collection As SiteCollection
            Private m_Index As Integer
            Public Sub New(ByVal collection As SiteCollection)
                m_Collection = collection
                m_Index = -1
            End Sub
            Public ReadOnly Property Current() As Object Implements IEnumerator.Current
                Get
                    Return m_Collection.m_Site.Item(m_Index)
                End Get
            End Property
            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                m_Index += 1
                If (m_Index >= m_Collection.m_Site.Count) Then
                    Return False
                Else
                    Return True
                End If
            End Function
            Public Sub Reset() Implements IEnumerator.Reset
                m_Index = -1
            End Sub
        End Class

        Public Sub New(ByVal supervisionMgr As SupervisionManager)
            ' Supervision must be set first, because the central services object is read from it;
            ' assigning that object also attaches the node event handlers.
            Supervision = supervisionMgr
            'Initialise  field
            AocCentralServices = Supervision.AocCentralServices
        End Sub

        Public Overloads Sub AddSite(ByVal site As Site)
            ' There is no duplicate check: adding the same site twice stores it twice and raises
            ' Added twice.
            m_Site.Add(site)
            RaiseEvent Added(Me, New SiteEventArgs(site.GUID))
        End Sub

        Public Overloads Function ContainsSite(ByVal site As Site) As Boolean
            Return m_Site.Contains(site)
        End Function

        Public Overloads Sub RemoveSite(ByVal site As Site)
            If IsNothing(site) Then
                Exit Sub
            End If
            ' ArrayList.Remove drops only the first occurrence and does nothing when the site is
            ' absent, yet Deleted is raised in both cases.
            m_Site.Remove(site)
            RaiseEvent Deleted(Me, New SiteEventArgs(site.GUID))
        End Sub


        Public Overloads Function GetSites() As Site()
            ' With no sites the upper bound is -1, which gives an empty array rather than Nothing.
            ' The array is a snapshot, so later changes to the collection do not affect it.
            Dim Sites(m_Site.Count - 1) As Site
            m_Site.CopyTo(Sites, 0)
            Return Sites
        End Function

        Public Sub ClearSites()
            Dim site As Site
            ' Each site's devices are emptied before the sites are dropped, and no Deleted event
            ' is raised for them.
            For Each site In m_Site
                site.Devices.ClearDevices()
            Next
            m_Site.Clear()
        End Sub

        Public Overloads Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return New SiteEnumerator(Me)
        End Function
        Public ReadOnly Property Count() As Integer
            Get
                Count = m_Site.Count
                ' Logs only when the count differs from the previous read. Because m_Count starts
                ' at 0, the first read of an empty collection is not logged.
                If (Count <> m_Count) Then
                    m_Count = Count
                    MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, "Timer Ext -> count = " & Count & "(" & TimeOfDay() & ")")
                End If
                Return m_Site.Count
            End Get
        End Property

        ''' <summary>
        ''' Find the site with the indicated guid
        ''' </summary>
        ''' <param name="guid"></param>
        ''' <returns> Nothing if not found</returns>
        ''' <remarks></remarks>
        Public Function GetSiteFromGuid(ByVal guid As String) As Site
            Dim site As Site
            GetSiteFromGuid = Nothing
            ' A Nothing or empty guid, or no match, returns Nothing. The comparison is
            ' case-sensitive, and the first matching site wins.
            If Not guid Is Nothing Then
                If (guid.Length <> 0) Then
                    For Each site In Me
                        If (site.GUID.Equals(guid)) Then
                            GetSiteFromGuid = site
                            Exit Function
                        End If
                    Next
                End If
            End If

        End Function


        Private Enum ConnectionCommand As Integer
            Connect = 0
            Disconnect = 1
        End Enum
        ''' <summary>
        ''' State handed to the pool callback: which site to act on, whether to connect or
        ''' disconnect, and the mode passed to Site.Connect.
        ''' </summary>
        Private Class TaskInfo
            Public Handle As RegisteredWaitHandle = Nothing
            Public selectedSite As Site = Nothing
            Public cnxCmd As ConnectionCommand = SiteCollection.ConnectionCommand.Disconnect
            Public cnxMode As ConnectionMode = ConnectionMode.Automatic
            'Constructor
            Public Sub New(ByVal _site As Site, ByVal _cnxCmd As ConnectionCommand, ByVal _CnxMode As ConnectionMode)
                selectedSite = _site
                cnxMode = _CnxMode
                cnxCmd = _cnxCmd
            End Sub

        End Class

        Public Function Connect() As Boolean
            Return Connect(ConnectionMode.Automatic)
        End Function
        Public Function Connect(ByVal siteGuid As String) As Boolean
            Return Connect(siteGuid, ConnectionMode.Automatic)
        End Function

        Public Function Connect(ByVal siteGuid As String, ByVal CnxMode As ConnectionMode) As Boolean
            Dim site As Site
            For Each site In Me
                ' Only the first site with this GUID is scheduled; when none matches, the function
                ' returns its default of False.
                If (site.GUID.Equals(siteGuid)) Then
                    ' Insert code to execute connection command as a pooling task.
                    Dim wo As New Threading.ManualResetEvent(False)
                    ' Queue the task.
                    Dim ti As New TaskInfo(site, ConnectionCommand.Connect, CnxMode)
                    ' Registers a wait on an event that is never signalled, with a 0 ms timeout
                    ' and execute-once set. The pool therefore runs SitesConnectionManagementProc
                    ' almost at once with timeout True, which queues the connection off the
                    ' calling thread.
                    ti.Handle = ThreadPool.RegisterWaitForSingleObject(wo, New WaitOrTimerCallback(AddressOf SitesConnectionManagementProc), ti, 0, True)
                    Connect = True
                    Exit Function
                End If
            Next
        End Function
        ''' <summary>
        ''' Queues one task per site, so sites connect concurrently in no set order. The result is
        ''' True even when there are no sites.
        ''' </summary>
        Public Function Connect(ByVal CnxMode As ConnectionMode) As Boolean
            Dim site As Site
            For Each site In Me
                ' Insert code to execute connection command as a pooling task.
                Dim wo As New Threading.ManualResetEvent(False)
                ' Queue the task.
                Dim ti As New TaskInfo(site, ConnectionCommand.Connect, CnxMode)
                ti.Handle = ThreadPool.RegisterWaitForSingleObject(wo, New WaitOrTimerCallback(AddressOf SitesConnectionManagementProc), ti, 0, True)
            Next
            Return True
        End Function
        Public Function Disconnect() As Boolean
            Dim site As Site
            ' Insert code to execute connection command as a pooling task.
            For Each site In Me
                Dim wo As New Threading.ManualResetEvent(False)
                ' Queue the task.
                Dim ti As New TaskInfo(site, ConnectionCommand.Disconnect, ConnectionMode.Pooling)
                ti.Handle = ThreadPool.RegisterWaitForSingleObject(wo, New WaitOrTimerCallback(AddressOf SitesConnectionManagementProc), ti, 0, True)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Runs on a thread-pool thread. The timeout argument is ignored because every registration
        ''' uses a 0 ms timeout on an unsignalled event. The second log line is written only if
        ''' Site.Connect or Site.Disconnect returns without throwing.
        ''' </summary>
        Public Shared Sub SitesConnectionManagementProc(ByVal task As Object, ByVal timeout As Boolean)
            Dim ti As TaskInfo = CType(task, TaskInfo)
            If ti IsNot Nothing Then
                If ti.selectedSite IsNot Nothing Then
                    Select Case ti.cnxCmd
                        Case ConnectionCommand.Connect
                            MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, "Connection Requested for site name:" + ti.selectedSite.Name)
                            ti.selectedSite.Connect(ti.cnxMode)
                            MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, "Connection Done for site name:" + ti.selectedSite.Name)
                        Case ConnectionCommand.Disconnect
                            MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, "Disconnection Requested for site name:" + ti.selectedSite.Name)
                            ti.selectedSite.Disconnect()
                            MyGLog.Add(Assembly.SITE_SUPERVISION, Severity.DEBUG, Category.INFO_3, "Disconnection Done for site name:" + ti.selectedSite.Name)
                    End Select
                End If
            End If
        End Sub

        Public Property AocCentralServices() As CaocCentralServices
            Get
                Return m_AocCS
            End Get
            Set(ByVal Value As CaocCentralServices)
                m_AocCS = Value
            End Set
        End Property

        Public Property Supervision() As SupervisionManager
            Get
                Return m_supervision
            End Get
            Set(ByVal Value As SupervisionManager)
                m_supervision = Value
            End Set

        End Property

        ''' <summary>
        ''' Re-reads the whole node list from the network global properties and adds a Site for each
        ''' node whose Guid property matches the event's node GUID. A nonzero return from any of
        ''' these calls ends the handler without adding anything.
        ''' </summary>
        Private Sub m_AocCS_nodeAddedEventHandler(ByVal sender As Object, ByVal oxoNode As aocCS.NodeEventArgs) Handles m_AocCS.nodeAddedEventHandler
            Dim aocNetwork As CSNetwork = Nothing
            Dim ReadDone As Integer
            Dim strGuid As String = String.Empty
            If Not (oxoNode Is Nothing) Then
                If AocCentralServices.GetNetworkGlobalProperties(aocNetwork) = 0 Then
                    If Not (aocNetwork Is Nothing) Then
                        Dim tabNode As CSNode() = Nothing
                        If aocNetwork.getNodes(tabNode) = 0 Then
                            For Each oneNode As CSNode In tabNode
                                If Not (oneNode Is Nothing) Then
                                    ' Retrieve exent guid
                                    If (oneNode.ReadPropertyString("Guid", strGuid, ReadDone) = 0) Then
                                        ' A site is added only when the read succeeds with return
                                        ' value 0 and sets ReadDone to a nonzero value. Nothing
                                        ' checks whether a site with this GUID is already in the
                                        ' list.
                                        If ((ReadDone <> 0) AndAlso (oxoNode.m_nodeGuid.Equals(strGuid))) Then
                                            ' Good site has been created
                                            AddSite(New Site(oneNode, Me))
                                        End If
                                    End If
                                End If
                            Next
                        End If

                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Every site whose GUID matches is disconnected and removed, each raising Deleted.
        ''' </summary>
        Private Sub m_AocCS_nodeDeletedEventHandler(ByVal sender As Object, ByVal oxoNode As aocCS.NodeEventArgs) Handles m_AocCS.nodeDeletedEventHandler
            ' Loops over the GetSites copy so that RemoveSite can change m_Site without disturbing
            ' the loop. The disconnection runs here synchronously, not through the thread pool.
            For Each site As Site In GetSites()
                If Not (site Is Nothing) Then
                    If (site.GUID.Equals(oxoNode.m_nodeGuid)) Then
                        site.Disconnect()
                        RemoveSite(site)
                    End If
                End If
            Next

        End Sub

    End Class

End Namespace

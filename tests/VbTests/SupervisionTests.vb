Imports System.IO
Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading.Tasks
Imports ValtaZa
Imports ValtaZa.Supervision
Imports ValtaZa.Supervision.Listeners
Imports Fwd = ValtaZa.Supervision.DeviceForwardStates
Imports St = ValtaZa.Supervision.DeviceStates
Imports Sv = ValtaZa.SupervisionService

Public Class SupervisionTests

    ''' <summary>
    ''' WithoutRemoteNode's pattern matches a node Guid ending in "02}", which is RemoteGuid, so the
    ''' local node ending in "01}" is never removed.
    ''' </summary>
    Private Const LocalGuid As String = "{3A9E61C2-5B0D-4F7A-9C11-000000000001}"
    Private Const RemoteGuid As String = "{3A9E61C2-5B0D-4F7A-9C11-000000000002}"

    ' The PBX stand-in of the remote node (port PBX_TEST_PORT + 1), with lines 200 and 201.
    Private Shared m_remote As OxoServer.PbxServer

    ''' <summary>
    ''' The server is made and started on the first read and then kept in the shared field for every
    ''' later test in the run; nothing here stops it. Its port is one above the local PBX's, e.g.
    ''' 5001 when TestPbx.Port is 5000.
    ''' </summary>
    Private Shared ReadOnly Property Remote As OxoServer.PbxServer
        Get
            If m_remote Is Nothing Then
                ' The file name carries the port, so runs on different ports write different users
                ' files.
                Dim users As String = Path.Combine(Path.GetTempPath(), "users-" & TestPbx.Port & "-remote.xml")
                File.WriteAllText(users, "<users><user login=""dave"" password=""4444"" number=""200"" name=""Dave"" />" &
                                         "<user login=""erin"" password=""5555"" number=""201"" name=""Erin"" /></users>")
                m_remote = New OxoServer.PbxServer(CInt(TestPbx.Port) + 1, users)
                m_remote.Start()
            End If
            Return m_remote
        End Get
    End Property

    ' A line logged in on the remote PBX.
    Private Shared Function RemoteLine(ByVal login As String, ByVal password As String) As ExtensionItem
        ' Reading Remote only for its side effect makes sure the remote server is listening before
        ' the line logs in to it.
        Dim unused As Object = Remote
        Dim s As Session = TestPbx.NewSession()
        ' Both the request port and the event port point at the remote server, so the line's
        ' requests and events go to it rather than to the local PBX.
        s.ExtensionItems.Port = CStr(CInt(TestPbx.Port) + 1)
        s.ExtensionItems.EvtPort = s.ExtensionItems.Port
        Dim ext As ExtensionItem = Nothing
        ' Add fills ext through its ByRef argument; that item is what the caller gets back.
        s.ExtensionItems.Add(login, password, ext)
        Return ext
    End Function

    ' A session holding alice's line, whose supervision reads the central services data given.
    Private Shared Function SupervisingSession(ByVal data As String, ByRef alice As ExtensionItem) As Session
        Dim s As Session = TestPbx.NewSession()
        ' The central services object reads the data file given, so a test can hand in an edited
        ' copy from CentralServicesData.
        s.CentralServices = New AocCS.CaocCentralServices(data)
        s.ExtensionItems.Add("alice", "1111", alice)
        Return s
    End Function

    ' A copy of the central services data, rewritten by the function given (the AocCS stand-in
    ' watches the file: a temp file replaces it).
    Private Shared Function CentralServicesData(ByVal name As String, ByVal edit As Func(Of String, String)) As String
        ' The name tells apart the copies that different tests make, and the port keeps runs on
        ' different ports from sharing a file.
        Dim file As String = Path.Combine(Path.GetTempPath(), "centralservices-" & TestPbx.Port & "-" & name & ".xml")
        ' The edit function gets the whole text of the shared data file and returns the text to
        ' write to the copy.
        IO.File.WriteAllText(file, edit(IO.File.ReadAllText(TestPbx.CentralServicesData)))
        Return file
    End Function

    Private Shared Sub Rewrite(ByVal file As String, ByVal text As String)
        ' The new text is written to a sibling file and then swapped in with File.Replace.
        ' File.Replace needs the target to exist, so Rewrite only works on a file that
        ' CentralServicesData has already made. The Nothing argument means no backup is kept.
        IO.File.WriteAllText(file & ".new", text)
        IO.File.Replace(file & ".new", file, Nothing)
    End Sub

    Private Shared Function WithoutRemoteNode(ByVal text As String) As String
        ' Singleline lets the dot cross line breaks, and the lazy .*? stops at the first </node>
        ' after the match. That removes only the remote node, not everything up to the last
        ' </node> in the file.
        Return Regex.Replace(text, "<node Guid=""\{[^}]*02\}"".*?</node>", "", RegexOptions.Singleline)
    End Function

    ' An immediate forward of the line, set through its phone service. (ExtensionItem.Forward
    ' first translates the number, which fails while the registry names a dialing location that
    ' does not exist.)
    Private Shared Sub ForwardTo(ByVal line As ExtensionItem, ByVal number As String)
        ' The state is built field by field and sent to the line's phone service session. Only the
        ' type, target type and number are set.
        Dim state As New PhoneService.AlcForwardState()
        state.type = PhoneService.AlcForwardType.IMMEDIATE
        state.targetType = PhoneService.AlcForwardTargetType.NUMBER
        state.targetNumber = number
        line.session.setForwardState(state)
    End Sub

    ' A call between two lines as the PBX's call handling records it: one side in each user's
    ' Calls, then LineChanged for both.
    Private Shared Sub SetCall(ByVal pbx As OxoServer.Pbx, ByVal caller As String, ByVal called As String, ByVal answered As Boolean)
        ' The pbx lock is held across both users' changes, so any other code locking the same
        ' object never sees one side of the call without the other.
        SyncLock pbx
            Dim a As OxoServer.User = pbx.UserByNumber(caller)
            Dim b As OxoServer.User = pbx.UserByNumber(called)
            ' Both call lists are cleared first, so each user holds exactly one call afterwards.
            ' Calling SetCall again for the same pair, ringing then answered, replaces the call
            ' instead of adding a second.
            a.Calls.Clear()
            b.Calls.Clear()
            Dim outgoing As New OxoServer.PbxCall()
            outgoing.Party = called
            ' An answered call is active on both sides; otherwise the caller is ringingOutgoing
            ' and the called side ringingIncoming. In the first test these give 100 Busy/Outgoing
            ' and 101 Alerted/Incoming.
            outgoing.State = If(answered, PhoneService.CallState.active, PhoneService.CallState.ringingOutgoing)
            outgoing.Internal = True
            Dim incoming As New OxoServer.PbxCall()
            incoming.Party = caller
            incoming.State = If(answered, PhoneService.CallState.active, PhoneService.CallState.ringingIncoming)
            incoming.Incoming = True
            incoming.Internal = True
            a.Calls.Add(outgoing)
            b.Calls.Add(incoming)
            ' LineChanged is raised only after both calls are in place, so neither line's notice
            ' describes a half-set call.
            pbx.OnLineChanged(a)
            pbx.OnLineChanged(b)
        End SyncLock
    End Sub

    Private Shared Sub HangUp(ByVal pbx As OxoServer.Pbx, ByVal ParamArray numbers As String())
        SyncLock pbx
            For Each n As String In numbers
                ' Unlike Reset, each cleared line is announced with LineChanged, so supervision
                ' sees the lines go idle.
                pbx.UserByNumber(n).Calls.Clear()
                pbx.OnLineChanged(pbx.UserByNumber(n))
            Next
        End SyncLock
    End Sub

    ' Puts the stand-in's lines back to idle, with no forward, DND or nomadic mode (no event is sent, so
    ' none is still being read when the test ends).
    Private Shared Sub Reset(ByVal pbx As OxoServer.Pbx, ByVal ParamArray numbers As String())
        SyncLock pbx
            For Each n As String In numbers
                Dim u As OxoServer.User = pbx.UserByNumber(n)
                u.Calls.Clear()
                u.NomadNumber = ""
                u.StaticState.doNotDisturbActivated = False
                u.StaticState.forwardState = New PhoneService.AlcForwardState()
                u.StaticState.forwardState.targetNumber = ""
            Next
        End SyncLock
    End Sub

    Private Shared Function Describe(ByVal site As Site) As String
        Return site.Name & " " & site.IPAddress & ":" & site.Port & " " & site.Location.ToString()
    End Function

    Private Shared Function Devices(ByVal site As Site) As List(Of String)
        Dim list As New List(Of String)
        For Each d As Device In site.Devices.GetDevices()
            ' An empty first name leaves a trailing space, as in "102 Reception ", and a device
            ' with no names gives "103  " with two spaces.
            list.Add(d.Number & " " & d.Name & " " & d.Firstname)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Returns Nothing for a number the site lacks; the callers pass only numbers they expect the
    ''' site to have.
    ''' </summary>
    Private Shared Function DeviceOf(ByVal site As Site, ByVal number As String) As Device
        For Each d As Device In site.Devices
            If d.Number = number Then Return d
        Next
        Return Nothing
    End Function

    ' Records each device's ChangeEvent and the site's DeviceCollection.Modified as
    ' "change <number>" and "modified <number>".
    Private Shared Function Recorded(ByVal site As Site) As List(Of String)
        Dim events As New List(Of String)
        ' Only devices present when Recorded runs get a ChangeEvent handler. A device added later
        ' shows up only through Modified.
        For Each d As Device In site.Devices
            AddHandler d.ChangeEvent, Sub(sender As Object, e As ChangeEventArgs)
                                          ' The handlers lock the list because listener threads
                                          ' may raise events while others are being added.
                                          SyncLock events
                                              events.Add("change " & CType(sender, Device).Number)
                                          End SyncLock
                                      End Sub
        Next
        AddHandler site.Devices.Modified, Sub(sender As Object, e As DeviceEventArgs)
                                              SyncLock events
                                                  events.Add("modified " & e.Device.Number)
                                              End SyncLock
                                          End Sub
        Return events
    End Function

    Private Shared Sub AssertState(ByVal site As Site, ByVal number As String, ByVal state As St, ByVal forward As Fwd, ByVal destination As String)
        Dim d As Device = DeviceOf(site, number)
        ' VB evaluates the arguments left to right, so the message is built after WaitFor returns.
        ' On failure it shows the last state seen, in the form state / forward state /
        ' destination.
        Assert.True(TestPbx.WaitFor(Function() d.State = state AndAlso d.ForwardState = forward AndAlso d.Destination = destination),
                    number & ": " & d.State.ToString() & " / " & d.ForwardState.ToString() & " / " & d.Destination)
    End Sub

    ' A site of the n-th node of the central services data, on a supervision that is not connected.
    Private Shared Function NewSite(ByVal data As String, ByVal n As Integer) As Site
        Dim manager As New SupervisionManager()
        ' The manager is new and never connected; it only supplies the central services data and
        ' the PbxList that the site is built with. In these tests index 0 is the local node and 1
        ' the remote one.
        manager.AocCentralServices = New AocCS.CaocCentralServices(data)
        Dim network As AocCS.CSNetwork = Nothing
        manager.AocCentralServices.GetNetworkGlobalProperties(network)
        Dim nodes() As AocCS.CSNode = Nothing
        network.getNodes(nodes)
        Return New Site(nodes(n), manager.PbxList)
    End Function

    Private Shared Function LineState(ByVal dynamic As Sv.AlcDynamicState, ByVal staticState As Sv.AlcStaticStateEx) As Sv.Supervision
        Dim s As New Sv.Supervision()
        ' The number is fixed at "100", the number of the Device made in the UpdateDevice tests;
        ' DeviceChangesAddRemoveAndModifyTheSiteDevices overrides it.
        s.number = "100"
        s.dynamicState = dynamic
        s.staticState = staticState
        Return s
    End Function

    Private Shared Function CallOf(ByVal state As Sv.CallState, Optional ByVal type As Sv.CallType = Nothing) As Sv.AlcDynamicState
        Dim d As New Sv.AlcDynamicState()
        d.callState = state
        ' The Specified flag marks the call state as present; a type left at Nothing gives a call
        ' with no callType.
        d.callStateSpecified = True
        d.callType = type
        Return d
    End Function

    Private Shared Function Forwarded(ByVal type As Sv.AlcForwardType, ByVal target As Sv.AlcForwardTargetType, ByVal number As String) As Sv.AlcStaticStateEx
        Dim s As New Sv.AlcStaticStateEx()
        s.forwardState = New Sv.AlcForwardState()
        s.forwardState.type = type
        ' Both Specified flags are set so the forward type and target type count as given; the
        ' number may be Nothing.
        s.forwardState.typeSpecified = True
        s.forwardState.targetType = target
        s.forwardState.targetTypeSpecified = True
        s.forwardState.targetNumber = number
        Return s
    End Function

    Private Shared Function DeviceChange(ByVal number As String, ByVal status As Sv.AlcDeviceStatus) As Sv.Device
        Dim d As New Sv.Device()
        d.number = number
        d.status = status
        Return d
    End Function

    ' J15: with event supervision (snapshot("-1") answers "unknown session") the sites get the
    ' HTTP SOAP event listeners, without it (snapshot is a fault) the pooling listeners.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub SupervisionFollowsTheLinesOfEverySite(ByVal events As Boolean)
        ' The Theory runs once with each setting on both PBXs. Finally puts both back to True, the
        ' setting the other tests start from.
        TestPbx.Server.Pbx.SupervisionEvents = events
        Remote.Pbx.SupervisionEvents = events
        Dim alice As ExtensionItem = Nothing
        Dim session As Session = SupervisingSession(TestPbx.CentralServicesData, alice)
        ' alice's line is monitored before Connect; as the local-only test shows, the local site
        ' is in service only while that line is monitored.
        MonitoringTests.Monitored(alice)
        Dim dave As ExtensionItem = RemoteLine("dave", "4444")
        ' 201's DND is set straight on the remote server's state before Connect, with no event, so
        ' it can reach the site only through the first data read.
        Remote.Pbx.UserByNumber("201").StaticState.doNotDisturbActivated = True
        Try
            Dim supervision As SupervisionManager = session.Supervision
            Assert.True(supervision.Connect())
            Dim local As Site = supervision.PbxList.GetSiteFromGuid(LocalGuid)
            Dim remoteSite As Site = supervision.PbxList.GetSiteFromGuid(RemoteGuid)
            Assert.Equal(2, supervision.PbxList.Count)
            ' GetSites lists the local site before the remote one.
            Assert.Equal({local, remoteSite}, supervision.PbxList.GetSites())
            Assert.Equal("Local PBX 127.0.0.1:" & TestPbx.Port & " Local", Describe(local))
            Assert.Equal("Remote PBX 127.0.0.1:" & (CInt(TestPbx.Port) + 1) & " Remote", Describe(remoteSite))
            Assert.Equal({"100 Martin Alice", "101 Durand Bob", "102 Reception "}, Devices(local))
            Assert.Equal("200 Petit Carol", Devices(remoteSite)(0))
            ' The recorders are attached after Connect, so they cover the devices the sites hold
            ' at that point.
            Dim localEvents As List(Of String) = Recorded(local)
            Dim remoteEvents As List(Of String) = Recorded(remoteSite)
            Assert.True(TestPbx.WaitFor(Function() local.ConnectionStatus = ConnectionStatus.InService AndAlso remoteSite.ConnectionStatus = ConnectionStatus.InService))

            ' The call rings first and is answered next, then both lines hang up. The asserts
            ' follow 100 from Busy to Idle and 101 from Alerted to Busy.
            SetCall(TestPbx.Server.Pbx, "100", "101", False)
            AssertState(local, "100", St.Busy Or St.Internal Or St.Outgoing, Fwd.None, "")
            AssertState(local, "101", St.Alerted Or St.Internal Or St.Incoming, Fwd.None, "")
            SetCall(TestPbx.Server.Pbx, "100", "101", True)
            AssertState(local, "101", St.Busy Or St.Internal Or St.Incoming, Fwd.None, "")
            HangUp(TestPbx.Server.Pbx, "100", "101")
            AssertState(local, "100", St.Idle, Fwd.None, "")
            ForwardTo(alice, "102")
            AssertState(local, "100", St.Idle, Fwd.Immediate, "102")
            ' DND takes the place of the immediate forward: Destination becomes empty and the
            ' forward bits hold only DoNotDisturb.
            alice.DND = True
            AssertState(local, "100", St.Idle, Fwd.DoNotDisturb, "")
            Dim nomad As New PhoneService.NomadLogin()
            nomad.mode = PhoneService.NomadMode.privatePhone
            nomad.homeNumber = "0612"
            ' Code 0 is the success the assertion expects; nomad mode then adds the Nomad bit next
            ' to DoNotDisturb, and its home number becomes NomadDestination.
            Assert.Equal(0, alice.session.nomadLogin(nomad).code)
            AssertState(local, "100", St.Idle, Fwd.DoNotDisturb Or Fwd.Nomad, "")
            Assert.Equal("0612", DeviceOf(local, "100").NomadDestination)
            Assert.Contains("change 101", localEvents)
            Assert.Contains("modified 101", localEvents)

            ForwardTo(dave, "201")
            AssertState(remoteSite, "200", St.Idle, Fwd.Immediate, "201")
            ' 201, which the central services data lacks, has its state from the first data too.
            AssertState(remoteSite, "201", St.Idle, Fwd.DoNotDisturb, "")
            ' This time 201 calls 200, so 200 is the called side and shows Alerted/Incoming while
            ' its immediate forward to 201 stays.
            SetCall(Remote.Pbx, "201", "200", False)
            AssertState(remoteSite, "200", St.Alerted Or St.Internal Or St.Incoming, Fwd.Immediate, "201")
            dave.DND = True
            AssertState(remoteSite, "200", St.Alerted Or St.Internal Or St.Incoming, Fwd.DoNotDisturb, "")
            Assert.Contains("change 200", remoteEvents)
            Assert.Contains("modified 200", remoteEvents)

            ' Only the site named "Remote PBX" is disconnected; its status is OutOfService as soon
            ' as the call returns, while the local site keeps running.
            supervision.Disconnect("Remote PBX")
            Assert.Equal(ConnectionStatus.OutOfService, remoteSite.ConnectionStatus)
            ' The count is taken before the remote hang-up. The wait for the local change at 282
            ' then gives any remote event time to arrive, and the count must not grow.
            Dim seen As Integer = remoteEvents.Count
            HangUp(Remote.Pbx, "200", "201")
            alice.DND = False
            ' With DND off, the immediate forward to 102 shows again and Nomad remains.
            AssertState(local, "100", St.Idle, Fwd.Immediate Or Fwd.Nomad, "102")
            Assert.Equal(seen, remoteEvents.Count)
            ' The disconnected site keeps the last state it saw, the ringing call, even though the
            ' PBX hung it up.
            Assert.Equal(St.Alerted Or St.Internal Or St.Incoming, DeviceOf(remoteSite, "200").State)

            supervision.Disconnect()
            ' Disconnect with no name takes every site out of PbxList. The local site's status
            ' then goes OutOfService on its own time, hence the wait.
            Assert.Equal(0, supervision.PbxList.Count)
            Assert.True(TestPbx.WaitFor(Function() local.ConnectionStatus = ConnectionStatus.OutOfService))
        Finally
            ' Cleanup stops monitoring, puts both PBXs' lines back with Reset and restores event
            ' supervision, so the next test starts from the same state.
            alice.MonitorStop()
            Reset(TestPbx.Server.Pbx, "100", "101")
            Reset(Remote.Pbx, "200", "201")
            TestPbx.Server.Pbx.SupervisionEvents = True
            Remote.Pbx.SupervisionEvents = True
        End Try
    End Sub

    ' Connect(True) takes the local node only. Its event listener subscribes on the event channel
    ' of the session's line: it has the devices' states from the snapshot at once (also of 102,
    ' which the central services data lacks), but is in service only while that line is monitored.
    <Fact>
    Public Sub ConnectLocalOnlyIsInServiceWhileTheLineIsMonitored()
        Dim alice As ExtensionItem = Nothing
        ' The copy drops 102's user element, so 102 can come only from the PBX snapshot.
        Dim data As String = CentralServicesData("no102", Function(t) t.Replace("<user User_name=""Reception"" User_firstName="""" User_mainNumber=""102"" />", ""))
        Dim session As Session = SupervisingSession(data, alice)
        Dim bob As ExtensionItem = TestPbx.Line("bob", "2222")
        ' bob's forward and 102's DND are set before Connect so that the snapshot carries them.
        ForwardTo(bob, "100")
        TestPbx.Server.Pbx.UserByNumber("102").StaticState.doNotDisturbActivated = True
        Try
            Dim supervision As SupervisionManager = session.Supervision
            Assert.True(supervision.Connect(True))
            Assert.Equal(1, supervision.PbxList.Count)
            Dim local As Site = supervision.PbxList.GetSiteFromGuid(LocalGuid)
            AssertState(local, "101", St.Idle, Fwd.Immediate, "100")
            AssertState(local, "102", St.Idle, Fwd.DoNotDisturb, "")
            ' The states are already filled from the snapshot, but the site stays out of service
            ' until alice's line is monitored.
            Assert.Equal(ConnectionStatus.OutOfService, local.ConnectionStatus)
            MonitoringTests.Monitored(alice)
            Assert.True(TestPbx.WaitFor(Function() local.ConnectionStatus = ConnectionStatus.InService))
            bob.DND = True
            AssertState(local, "101", St.Idle, Fwd.DoNotDisturb, "")
            alice.MonitorStop()
            Assert.True(TestPbx.WaitFor(Function() local.ConnectionStatus = ConnectionStatus.OutOfService))
            supervision.Disconnect()
            ' Monitoring the line again brings the disconnected site nothing.
            Dim events As List(Of String) = Recorded(local)
            MonitoringTests.Monitored(alice)
            bob.DND = False
            Threading.Thread.Sleep(1000)
            Assert.Empty(events)
            Assert.Equal(ConnectionStatus.OutOfService, local.ConnectionStatus)
        Finally
            alice.MonitorStop()
            Reset(TestPbx.Server.Pbx, "101", "102")
        End Try
    End Sub

    ' A node that joins the central services' network becomes a site of PbxList (Added), which
    ' Connect(guid) connects; a node that leaves is disconnected and taken out (Deleted).
    <Fact>
    Public Sub NodesJoiningAndLeavingTheNetworkChangePbxList()
        ' With event supervision off on the remote PBX, the remote site gets a pooling listener,
        ' which the reflection at 362 relies on.
        Remote.Pbx.SupervisionEvents = False
        ' The session starts from data without the remote node, so Connect finds the local node
        ' only.
        Dim data As String = CentralServicesData("nodes", AddressOf WithoutRemoteNode)
        Dim alice As ExtensionItem = Nothing
        Dim supervision As SupervisionManager = SupervisingSession(data, alice).Supervision
        Dim unused As Object = Remote
        Dim changes As New List(Of String)
        AddHandler supervision.PbxList.Added, Sub(sender As Object, e As SiteEventArgs) changes.Add("added " & e.GUID)
        AddHandler supervision.PbxList.Deleted, Sub(sender As Object, e As SiteEventArgs) changes.Add("deleted " & e.GUID)
        Dim remoteSite As Site = Nothing
        Try
            Assert.True(supervision.Connect())
            Assert.Equal({"added " & LocalGuid}, changes)
            ' Putting the full text back makes the watched file gain the remote node; PbxList then
            ' grows to 2 and raises Added.
            Rewrite(data, IO.File.ReadAllText(TestPbx.CentralServicesData))
            Assert.True(TestPbx.WaitFor(Function() supervision.PbxList.Count = 2))
            remoteSite = supervision.PbxList.GetSiteFromGuid(RemoteGuid)
            Assert.Equal("Remote PBX 127.0.0.1:" & (CInt(TestPbx.Port) + 1) & " Remote", Describe(remoteSite))
            ' A node that joins is added to PbxList but not connected until Connect(guid) is
            ' called.
            Assert.Equal(ConnectionStatus.OutOfService, remoteSite.ConnectionStatus)
            Assert.True(supervision.Connect(RemoteGuid))
            Assert.True(TestPbx.WaitFor(Function() remoteSite.ConnectionStatus = ConnectionStatus.InService))
            ' Its pooling listener's worker, a foreground thread, keeps a client process alive.
            Dim listener As Object = GetType(Site).GetProperty("m_Listener", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(remoteSite)
            Dim worker As Threading.Thread = CType(GetType(PoolingListener).GetField("m_WorkerThread", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(listener), Threading.Thread)
            Assert.False(worker.IsBackground)
            Dim events As List(Of String) = Recorded(remoteSite)
            ' Removing the remote node from the file again should disconnect the site and raise
            ' Deleted.
            Rewrite(data, WithoutRemoteNode(IO.File.ReadAllText(TestPbx.CentralServicesData)))
            Assert.True(TestPbx.WaitFor(Function() supervision.PbxList.Count = 1))
            Assert.Equal({"added " & LocalGuid, "added " & RemoteGuid, "deleted " & RemoteGuid}, changes)
            ' Connect by a Guid that PbxList no longer holds returns False.
            Assert.False(supervision.Connect(RemoteGuid))
            Assert.True(TestPbx.WaitFor(Function() remoteSite.ConnectionStatus = ConnectionStatus.OutOfService AndAlso Not worker.IsAlive))
            ' A call on the remote PBX after the removal must not reach the removed site; the
            ' sleep gives any late event time to arrive.
            SetCall(Remote.Pbx, "200", "201", False)
            Threading.Thread.Sleep(1500)
            Assert.Empty(events)
        Finally
            ' remoteSite stays Nothing if the test fails before the lookup, so it is disconnected
            ' only when it was found.
            If remoteSite IsNot Nothing Then remoteSite.Disconnect()
            supervision.Disconnect()
            Reset(Remote.Pbx, "200", "201")
            Remote.Pbx.SupervisionEvents = True
        End Try
    End Sub

    ' An unreachable site: its capability check fails, so Connect waits and tries again, the site
    ' out of service, until Disconnect ends it.
    <Fact>
    Public Sub ASiteThatCannotBeReachedStaysOutOfServiceUntilDisconnected()
        ' The remote node's HttpPort is changed to 1, a port on which the test expects no PBX to
        ' answer.
        Dim data As String = CentralServicesData("unreachable", Function(t) t.Replace("HttpPort=""" & (CInt(TestPbx.Port) + 1) & """", "HttpPort=""1"""))
        Dim site As Site = NewSite(data, 1)
        Dim connecting As Task(Of Boolean) = Task.Run(Function() site.Connect())
        ' After 1.5 s the connect task has still not finished, because the site keeps retrying.
        Assert.False(connecting.Wait(1500))
        Assert.Equal(ConnectionStatus.OutOfService, site.ConnectionStatus)
        site.Disconnect()
        ' Disconnect ends the retry loop; Connect then returns False and the site stays out of
        ' service.
        Assert.True(connecting.Wait(5000))
        Assert.False(connecting.Result)
        Assert.Equal(ConnectionStatus.OutOfService, site.ConnectionStatus)
    End Sub

    ' A reachable site without event supervision connects through its pooling listener.
    <Fact>
    Public Sub ASiteThatIsReachedConnects()
        Remote.Pbx.SupervisionEvents = False
        Dim site As Site = NewSite(TestPbx.CentralServicesData, 1)
        Try
            Assert.True(site.Connect())
        Finally
            site.Disconnect()
            Remote.Pbx.SupervisionEvents = True
        End Try
    End Sub

    ' The polling listener of a remote site whose PBX refuses to supervise it (its line is unknown
    ' there) tries again until Disconnect, which the PBX answers "unknown session".
    <Fact>
    Public Sub ARemoteListenerRefusedSupervisionIsDisconnected()
        Dim unused As Object = Remote
        ' The remote node's main number becomes 299, which the remote users file lacks, since it
        ' has only 200 and 201.
        Dim listener As New PoolingRemoteListener(NewSite(CentralServicesData("refused", Function(t) t.Replace("User_mainNumber=""200""", "User_mainNumber=""299""")), 1))
        Try
            Dim connecting As Task(Of Boolean) = Task.Run(Function() listener.Connect())
            ' Connect keeps retrying while the PBX refuses, so the task is still running after 1.5
            ' s.
            Assert.False(connecting.Wait(1500))
            Dim disconnecting As Task(Of Boolean) = Task.Run(Function() listener.Disconnect())
            ' Disconnect must itself succeed and also end the pending Connect, which then returns
            ' False.
            Assert.True(disconnecting.Wait(5000) AndAlso disconnecting.Result)
            Assert.True(connecting.Wait(5000))
            Assert.False(connecting.Result)
        Finally
            listener.Dispose()
        End Try
    End Sub

    ' A listener connects again after a disconnect.
    <Theory>
    <InlineData("PoolingLocal")>
    <InlineData("PoolingRemote")>
    <InlineData("HttpSoapEventRemote")>
    Public Sub AListenerConnectsAgainAfterADisconnect(ByVal kind As String)
        Dim unused As Object = Remote
        Dim alice As ExtensionItem = Nothing
        ' Index 0 picks the local node for the local listener; the remote kinds use node 1.
        Dim site As Site = NewSite(TestPbx.CentralServicesData, If(kind = "PoolingLocal", 0, 1))
        ' The site's supervision is given a session with alice logged in before any listener is
        ' built on the site.
        site.Supervision.Session = SupervisingSession(TestPbx.CentralServicesData, alice)
        Dim listener As IListener = If(kind = "PoolingLocal", New PoolingLocalListener(site),
                                    If(kind = "PoolingRemote", CType(New PoolingRemoteListener(site), IListener), New HttpSoapEventRemoteListener(site)))
        Dim inService As Boolean = False
        AddHandler listener.ConnectionStatusChangeEventHandler, Sub(sender As Object, e As ConnectionStatusEventArgs) inService = (e.ConnectionStatus = ConnectionStatus.InService)
        Try
            For i As Integer = 1 To 2
                ' Connect runs on a task whose result is not checked; the loop waits on the status
                ' event instead.
                Task.Run(Function() listener.Connect())
                Assert.True(TestPbx.WaitFor(Function() inService), "Connect " & i)
                listener.Disconnect()
                ' The assertion runs straight after Disconnect, so the listener must raise the
                ' OutOfService change before Disconnect returns. The second round shows that a
                ' disconnected listener can connect again.
                Assert.False(inService)
            Next
        Finally
            listener.Dispose()
        End Try
    End Sub

    ' The PBX's device list changes (e_Devices) and the supervision of a number the site lacks.
    <Fact>
    Public Sub DeviceChangesAddRemoveAndModifyTheSiteDevices()
        Dim site As Site = NewSite(TestPbx.CentralServicesData, 0)
        Dim events As New List(Of String)
        AddHandler site.Devices.Added, Sub(sender As Object, e As DeviceEventArgs) events.Add("added " & e.Device.Number)
        AddHandler site.Devices.Deleted, Sub(sender As Object, e As DeviceEventArgs) events.Add("deleted " & e.Device.Number)
        AddHandler site.Devices.Modified, Sub(sender As Object, e As DeviceEventArgs) events.Add("modified " & e.Device.Number)
        Dim listener As New HttpSoapEventLocalListener(site)
        ' Traced against the site's 100, 101 and 102: 101 is modified, 103 added and 102 deleted.
        ' 104 is absent, so its delete raises nothing. 105 is absent, so its modify adds it and
        ' then modifies it.
        listener.OnDevices({DeviceChange("101", Sv.AlcDeviceStatus.MODIFIED), DeviceChange("103", Sv.AlcDeviceStatus.ADDED),
                            DeviceChange("102", Sv.AlcDeviceStatus.DELETED), DeviceChange("104", Sv.AlcDeviceStatus.DELETED),
                            DeviceChange("105", Sv.AlcDeviceStatus.MODIFIED)})
        Dim dnd As New Sv.AlcStaticStateEx()
        dnd.doNotDisturbActivatedSpecified = True
        dnd.doNotDisturbActivated = True
        Dim unknown As Sv.Supervision = LineState(Nothing, dnd)
        unknown.number = "106"
        ' A supervision for 106, which the site lacks, adds the device with only an added event.
        ' Its DND data still sets the forward state to DoNotDisturb.
        listener.OnSupervisions({unknown})
        Assert.Equal({"modified 101", "added 103", "deleted 102", "added 105", "modified 105", "added 106"}, events)
        ' Devices created from a change notice have no names, hence the two trailing spaces in
        ' "103  ".
        Assert.Equal({"100 Martin Alice", "101 Durand Bob", "103  ", "105  ", "106  "}, Devices(site))
        Assert.Equal(Fwd.DoNotDisturb, DeviceOf(site, "106").ForwardState)
    End Sub

    <Fact>
    Public Sub UpdateDeviceSetsTheStateBitsFromTheCall()
        ' The Device is built directly with no site, so UpdateDevice can be tested without any
        ' listener.
        Dim d As New Device("Martin", "Alice", "100", Nothing)
        Dim changes As Integer = 0
        AddHandler d.ChangeEvent, Sub(sender As Object, e As ChangeEventArgs) changes += 1
        Dim external As New Sv.CallType()
        external.external = True
        external.externalSpecified = True
        external.incoming = True
        external.incomingSpecified = True
        ' The external, incoming ringing call sets Alerted, External and Incoming. Each of the
        ' three different states raises one ChangeEvent.
        d.UpdateDevice(LineState(CallOf(Sv.CallState.ringingIncoming, external), Nothing))
        Assert.Equal(St.Alerted Or St.External Or St.Incoming, d.State)
        ' A call with no callType counts as Internal. The assertions expect Incoming after dialing
        ' but Outgoing after held.
        d.UpdateDevice(LineState(CallOf(Sv.CallState.dialing), Nothing))
        Assert.Equal(St.Busy Or St.Internal Or St.Incoming, d.State)
        d.UpdateDevice(LineState(CallOf(Sv.CallState.held), Nothing))
        Assert.Equal(St.Busy Or St.Internal Or St.Outgoing, d.State)
        Assert.Equal(3, changes)
        ' The same held state again leaves the device unchanged, and no ChangeEvent is raised, so
        ' the count stays at 3.
        d.UpdateDevice(LineState(CallOf(Sv.CallState.held), Nothing))
        Assert.Equal(3, changes)
        Dim unanswered As New Sv.CallType()
        unanswered.answered = False
        unanswered.answeredSpecified = True
        ' A ringing outgoing call marked as not answered keeps the line Idle with the Internal and
        ' Outgoing bits.
        d.UpdateDevice(LineState(CallOf(Sv.CallState.ringingOutgoing, unanswered), Nothing))
        Assert.Equal(St.Idle Or St.Internal Or St.Outgoing, d.State)
        d.UpdateDevice(LineState(CallOf(Sv.CallState.ringingIncoming), Nothing))
        Assert.Equal(St.Alerted Or St.Internal Or St.Incoming, d.State)
        Dim outOfService As New Sv.AlcStaticStateEx()
        outOfService.outOfServiceLogicSpecified = True
        outOfService.outOfServicePhysicSpecified = True
        ' Out-of-service flags that are given but false leave the line Idle. Only
        ' outOfServicePhysic set to True gives OutOfService.
        d.UpdateDevice(LineState(Nothing, outOfService))
        Assert.Equal(St.Idle, d.State)
        outOfService.outOfServicePhysic = True
        d.UpdateDevice(LineState(Nothing, outOfService))
        Assert.Equal(St.OutOfService, d.State)
        outOfService.outOfServicePhysic = False
        ' Once outOfServicePhysic is false again, an active call sets Busy as usual.
        d.UpdateDevice(LineState(CallOf(Sv.CallState.active), outOfService))
        Assert.Equal(St.Busy Or St.Internal Or St.Outgoing, d.State)
        ' No dynamic and no static state puts the line back to plain Idle.
        d.UpdateDevice(LineState(Nothing, Nothing))
        Assert.Equal(St.Idle, d.State)
    End Sub

    <Fact>
    Public Sub UpdateDeviceSetsTheForwardBitsFromTheStaticStateAndNomadMode()
        Dim d As New Device("Martin", "Alice", "100", Nothing)
        Dim changes As New List(Of String)
        AddHandler d.ChangeEvent, Sub(sender As Object, e As ChangeEventArgs) changes.Add(e.ForwardState.ToString())
        ' One UpdateDevice raises three ChangeEvents, and only the last carries the new forward
        ' state. Flags ToString lists the bits as "Immediate, Nomad, VoiceMail". The target "500
        ' " is trimmed to "500" for Destination.
        Dim s As Sv.Supervision = LineState(Nothing, Forwarded(Sv.AlcForwardType.IMMEDIATE, Sv.AlcForwardTargetType.VOICE_MAIL, "500  "))
        s.nomadMode = Sv.NomadMode.privatePhone
        s.nomadModeSpecified = True
        s.Ext1 = "0612"
        d.UpdateDevice(s)
        Assert.Equal(Fwd.Immediate Or Fwd.VoiceMail Or Fwd.Nomad, d.ForwardState)
        Assert.Equal("500", d.Destination)
        Assert.Equal("0612", d.NomadDestination)
        Assert.Equal({"None", "None", "Immediate, Nomad, VoiceMail"}, changes)
        ' The forward without a number keeps the old Destination "500". Nomad mode is not given
        ' this time, so the Nomad bit and NomadDestination are cleared.
        d.UpdateDevice(LineState(Nothing, Forwarded(Sv.AlcForwardType.ON_BUSY, Sv.AlcForwardTargetType.NUMBER, Nothing)))
        Assert.Equal(Fwd.OnBusy, d.ForwardState)
        Assert.Equal("500", d.Destination)
        Assert.Equal("", d.NomadDestination)
        Dim off As New Sv.AlcStaticStateEx()
        off.doNotDisturbActivatedSpecified = True
        ' DND given as false, with no forward state, changes neither the forward bits nor
        ' Destination.
        d.UpdateDevice(LineState(Nothing, off))
        Assert.Equal(Fwd.OnBusy, d.ForwardState)
        Assert.Equal("500", d.Destination)
        Dim dnd As New Sv.AlcStaticStateEx()
        dnd.doNotDisturbActivatedSpecified = True
        dnd.doNotDisturbActivated = True
        ' DND true on its own replaces the forward bits with DoNotDisturb and empties Destination;
        ' DND given as false afterwards clears them to None.
        d.UpdateDevice(LineState(Nothing, dnd))
        Assert.Equal(Fwd.DoNotDisturb, d.ForwardState)
        Assert.Equal("", d.Destination)
        d.UpdateDevice(LineState(Nothing, off))
        Assert.Equal(Fwd.None, d.ForwardState)
        ' The same DND state now also carries an ON_NO_ANSWER forward, and the assertions expect
        ' the forward, OnDelay, rather than DoNotDisturb.
        dnd.forwardState = Forwarded(Sv.AlcForwardType.ON_NO_ANSWER, Sv.AlcForwardTargetType.NUMBER, "102").forwardState
        d.UpdateDevice(LineState(Nothing, dnd))
        Assert.Equal(Fwd.OnDelay, d.ForwardState)
        ' No static state at all resets the forward bits to None and empties Destination.
        d.UpdateDevice(LineState(Nothing, Nothing))
        Assert.Equal(Fwd.None, d.ForwardState)
        Assert.Equal("", d.Destination)
    End Sub

End Class

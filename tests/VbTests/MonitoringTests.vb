Imports ValtaZa
Imports Prop = ValtaZa.ExtensionItem.aocExtensionProperties

''' <summary>
''' Each test builds a line with TestPbx.Line, records its events through Monitored and checks the
''' state those events leave on the PBX's side: sessions created, reused or closed, and
''' subscriptions lost and made again.
''' </summary>
Public Class MonitoringTests

    ' Monitors the line and records its events: "Monitoring", "MonitoringStop", and each
    ' PropertyChange as "<property>=<value>".
    Friend Shared Function Monitored(ByVal ext As ExtensionItem) As List(Of String)
        Dim events As New List(Of String)
        ' The list is filled by event handlers while the test polls it through WaitFor and Count,
        ' so adds and reads all lock the same list.
        Dim record As Action(Of String) = Sub(text As String)
                                              SyncLock events
                                                  events.Add(text)
                                              End SyncLock
                                          End Sub
        AddHandler ext.Monitoring, Sub() record("Monitoring")
        AddHandler ext.MonitoringStop, Sub() record("MonitoringStop")
        ' Both arguments come ByRef, so they are wrapped in a lambda of that exact shape. A
        ' Nothing value is recorded as empty text, and a state change gives an entry such as
        ' "PropConnectionState=StateInService", the string the tests look for.
        AddHandler ext.PropertyChange, Sub(ByRef p As Prop, ByRef v As Object) record(p.ToString() & "=" & If(v Is Nothing, "", v.ToString()))
        ' Monitoring starts asynchronously. Waiting for the "Monitoring" entry means every caller
        ' starts with the subscription in place, while the returned list keeps filling afterwards.
        ext.Monitor(ExtensionItem.aocMonitorModes.DiallerInSysTray)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Monitoring")))
        Return events
    End Function

    Friend Shared Function Count(ByVal events As List(Of String), ByVal text As String) As Integer
        SyncLock events
            ' Counts exact matches only, so a test can tell a second "Monitoring" after a
            ' resubscription from the first.
            Return events.FindAll(Function(e) e = text).Count
        End SyncLock
    End Function

    <Fact>
    Public Sub MonitorGoesInServiceByTheStateEventFromRelease600AndStopLogsOut()
        Dim ext As ExtensionItem = TestPbx.Line("alice", "1111")
        Dim events As List(Of String) = Monitored(ext)
        ' The in-service state arrives as a later event, so it is awaited. The session id is read
        ' before MonitorStop so the PBX's record of it can still be looked up afterwards.
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropConnectionState=StateInService")))
        Dim sessionId As String = ext.session.SessionID
        Assert.NotNull(TestPbx.Server.Pbx.Session(sessionId))
        ext.MonitorStop()
        ' Asserted with no wait, so MonitorStop is expected to have raised MonitoringStop before
        ' it returns. The next line shows that stopping also ends the session on the PBX.
        Assert.Contains("MonitoringStop", events.ToArray())
        Assert.Null(TestPbx.Server.Pbx.Session(sessionId))
    End Sub

    <Fact>
    Public Sub BelowRelease600TheLineIsInServiceWithoutTheStateEvent()
        ' With the user out of service, the newer line's state event cannot report it in service.
        ' The Finally restores the flag so later tests find the user in service.
        TestPbx.Server.Pbx.UserByLogin("carol").OutOfService = True
        Try
            Dim newer As List(Of String) = Monitored(TestPbx.Line("carol", "3333"))
            ' The third argument 500 builds a line that, per the test's name, lies below release
            ' 600. That line is still reported in service, although it gets no state event.
            Dim older As List(Of String) = Monitored(TestPbx.Line("carol", "3333", 500))
            Assert.Contains("PropConnectionState=StateInService", older.ToArray())
            ' Gives the newer line time to deliver any late event before its absence is asserted.
            Threading.Thread.Sleep(500)
            Assert.DoesNotContain("PropConnectionState=StateInService", newer.ToArray())
        Finally
            TestPbx.Server.Pbx.UserByLogin("carol").OutOfService = False
        End Try
    End Sub

    <Fact>
    Public Sub SessionsAreReusedAndAForgottenOneLogsInAgain()
        Dim first As ExtensionItem = TestPbx.Line("bob", "2222")
        Dim known As String = first.session.SessionID
        Dim reused As ExtensionItem = Nothing
        ' Add is handed the known session id and fills reused through its ByRef argument. The
        ' assertion expects the line to keep that session rather than log in anew.
        TestPbx.NewSession().ExtensionItems.Add("bob", "2222", reused, known)
        Assert.Equal(known, reused.session.SessionID)
        ' A line set up by hand on the session has no number from a login: it goes by its name
        Dim byHand As New ExtensionItem()
        byHand.SwitchInfo = "127.0.0.1"
        byHand.SwitchPort = TestPbx.Port
        byHand.SwitchEvtPort = TestPbx.Port
        byHand.LineName = "bob"
        byHand.session.SessionID = known
        Monitored(byHand)
        Assert.Equal("bob", byHand.Address)
        byHand.MonitorStop()

        ' The PBX forgets the session: the subscription answers 55 and the line logs in again.
        TestPbx.Server.Pbx.CloseSession(known)
        Dim events As List(Of String) = Monitored(reused)
        Assert.NotEqual(known, reused.session.SessionID)
        Assert.NotNull(TestPbx.Server.Pbx.Session(reused.session.SessionID))
        reused.MonitorStop()
    End Sub

    <Fact>
    Public Sub ALostEventStreamStopsMonitoringAndSubscribesAgain()
        Dim ext As ExtensionItem = TestPbx.Line("alice", "1111")
        Dim events As List(Of String) = Monitored(ext)
        ' Cutting the event channels must raise MonitoringStop without any call from the test.
        ' Count then waits, with a 40-second limit, for a second "Monitoring" entry.
        TestPbx.Server.Pbx.DropEventChannels()
        Assert.True(TestPbx.WaitFor(Function() events.Contains("MonitoringStop")))
        ' The library waits 30 seconds before it subscribes again.
        Assert.True(TestPbx.WaitFor(Function() Count(events, "Monitoring") = 2, 40))
        ext.MonitorStop()
    End Sub

End Class

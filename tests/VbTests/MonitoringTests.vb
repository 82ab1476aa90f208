Imports ValtaZa
Imports Prop = ValtaZa.ExtensionItem.aocExtensionProperties

Public Class MonitoringTests

    ' Monitors the line and records its events: "Monitoring", "MonitoringStop", and each
    ' PropertyChange as "<property>=<value>".
    Friend Shared Function Monitored(ByVal ext As ExtensionItem) As List(Of String)
        Dim events As New List(Of String)
        Dim record As Action(Of String) = Sub(text As String)
                                              SyncLock events
                                                  events.Add(text)
                                              End SyncLock
                                          End Sub
        AddHandler ext.Monitoring, Sub() record("Monitoring")
        AddHandler ext.MonitoringStop, Sub() record("MonitoringStop")
        AddHandler ext.PropertyChange, Sub(ByRef p As Prop, ByRef v As Object) record(p.ToString() & "=" & If(v Is Nothing, "", v.ToString()))
        ext.Monitor(ExtensionItem.aocMonitorModes.DiallerInSysTray)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("Monitoring")))
        Return events
    End Function

    <Fact>
    Public Sub MonitorGoesInServiceByTheStateEventFromRelease600AndStopLogsOut()
        Dim ext As ExtensionItem = TestPbx.Line("alice", "1111")
        Dim events As List(Of String) = Monitored(ext)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropConnectionState=StateInService")))
        Dim sessionId As String = ext.session.SessionID
        Assert.NotNull(TestPbx.Server.Pbx.Session(sessionId))
        ext.MonitorStop()
        Assert.Contains("MonitoringStop", events)
        Assert.Null(TestPbx.Server.Pbx.Session(sessionId))
    End Sub

End Class

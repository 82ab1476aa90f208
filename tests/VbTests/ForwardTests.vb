Imports Microsoft.Win32
Imports ValtaZa
Imports ValtaZa.PhoneService

Public Class ForwardTests

    ' The forward state the PBX holds for that line, as "TYPE target duration TARGETTYPE".
    Private Shared Function PbxForward(ByVal login As String) As String
        ' Reads the test PBX server's own state for the user, not what the client reports.
        Dim f As AlcForwardState = TestPbx.Server.Pbx.UserByLogin(login).StaticState.forwardState
        ' An empty target leaves two spaces in a row, as in "NO_FORWARD  0 NONE".
        Return f.type.ToString() & " " & f.targetNumber & " " & f.duration & " " & f.targetType.ToString()
    End Function

    <Fact>
    Public Sub ForwardsAndDndComeBackAsPropertyChanges()
        Dim ext As ExtensionItem = TestPbx.Line("alice", "1111")
        Dim events As List(Of String) = MonitoringTests.Monitored(ext)
        ext.UncondForward = "101"
        ' Changes reach the monitored list asynchronously, so the test waits instead of asserting
        ' at once.
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropUncondForward=101")))
        Assert.Equal("101", ext.UncondForward)
        ' Another session of the line, logged in but not monitored, asks for it.
        Dim other As ExtensionItem = TestPbx.Line("alice", "1111")
        Dim asked As New List(Of String)
        ' The handler's ByRef parameters match the PropertyChange event's signature.
        AddHandler other.PropertyChange, Sub(ByRef p As ExtensionItem.aocExtensionProperties, ByRef v As Object) asked.Add(p.ToString() & "=" & v.ToString())
        ' Only this item's handler gets the event, and only the active forward is reported, so
        ' exactly one entry is expected.
        other.GetForwardStateByEvent()
        Assert.Equal({"PropUncondForward=101"}, asked.ToArray())
        ext.DND = True
        Assert.True(TestPbx.WaitFor(Function() ext.DND))
        Assert.Contains("PropDND=0", events.ToArray())

        ' FwdDelay is set before the forward, so the no-answer request carries 15 seconds.
        ext.FwdDelay = 15
        ext.OnDelayForward = "102"
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropOnDelayForward=102")))
        ' Setting a delay forward replaces the unconditional one, because the PBX holds one
        ' forward per line.
        Assert.Equal("ON_NO_ANSWER 102 15 NUMBER", PbxForward("alice"))
        Assert.Equal("", ext.UncondForward)
        ' Forward settings are also saved in the registry, under a key named after the login.
        Using key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Lormevan\4902\ValtaZa\Settings\alice")
            Assert.Equal("102", key.GetValue("OnDelayForward"))
            Assert.Equal("15", key.GetValue("FwdDelay"))
        End Using
        events.Clear()
        ext.GetForwardStateByEvent()
        ' Asking again reports DND first, then the current forward.
        Assert.Equal(New String() {"PropDND=0", "PropOnDelayForward=102"}, events.ToArray())

        ext.OnBusyForward = "101"
        ' A busy forward clears the delay forward, so both conditions are waited for together.
        Assert.True(TestPbx.WaitFor(Function() ext.OnBusyForward = "101" AndAlso ext.OnDelayForward = ""))
        Assert.Contains("PropOnBusyForward=101", events.ToArray())
        ext.OnTextForward = "Back at 2"
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropOnTextForward=Back at 2") AndAlso ext.OnBusyForward = ""))

        ' Clearing the delay forward with an empty string removes all forwarding: DND and the text
        ' forward are cleared too.
        ext.OnDelayForward = ""
        Assert.True(TestPbx.WaitFor(Function() Not ext.DND AndAlso ext.OnTextForward = ""))
        Assert.Equal("NO_FORWARD  0 NONE", PbxForward("alice"))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Lormevan\4902\ValtaZa\Settings\alice").GetValue("OnDelayForward"))
        ext.MonitorStop()
    End Sub

    <Fact>
    Public Sub EachForwardModeSendsItsFields()
        Dim ext As ExtensionItem = TestPbx.Line("bob", "2222")
        ' Mode flags as used here: &H1 immediate, &H10 on busy, &H100000 on no answer, &H1000000
        ' text message, &H0 none.
        ext.Forward(&H1, "100", 0)
        Assert.Equal("IMMEDIATE 100 0 NUMBER", PbxForward("bob"))
        ext.Forward(&H1, "100", 0, ExtensionItem.aocForwardTargetType.VoiceMail)
        Assert.Equal("IMMEDIATE 100 0 VOICE_MAIL", PbxForward("bob"))
        ext.Forward(&H10, "102", 0)
        Assert.Equal("ON_BUSY 102 0 NUMBER", PbxForward("bob"))
        ' The delay goes in seconds, rounded half to even.
        ext.Forward(&H100000, "102", 2500)
        Assert.Equal("ON_NO_ANSWER 102 2 NUMBER", PbxForward("bob"))
        ext.Forward(&H1000000, "Back at 2", 0)
        Assert.Equal("IMMEDIATE Back at 2 0 TEXT_MESSAGE", PbxForward("bob"))
        ' With ForwardToVoiceMail set, the target becomes voice mail and the number is dropped.
        ext.ForwardToVoiceMail = True
        ext.Forward(&H10, "102", 0)
        Assert.Equal("ON_BUSY  0 VOICE_MAIL", PbxForward("bob"))
        ext.Forward(&H0, "", 0)
        Assert.Equal("NO_FORWARD  0 NONE", PbxForward("bob"))
        ' Removing the forward also resets ForwardToVoiceMail.
        Assert.False(ext.ForwardToVoiceMail)
    End Sub

    <Fact>
    Public Sub OnlyARealChangeRaisesAPropertyChange()
        Dim ext As ExtensionItem = TestPbx.Line("carol", "3333")
        Dim events As List(Of String) = MonitoringTests.Monitored(ext)
        ext.Forward(&H1, "100", 0)
        ' Sending the same forward twice must raise the unconditional change only once.
        ext.Forward(&H1, "100", 0)
        ext.DND = False
        ' The empty text-forward value comes three times. The test waits for at least three, then
        ' checks there are exactly three.
        Assert.True(TestPbx.WaitFor(Function() events.FindAll(Function(e) e = "PropOnTextForward=").Count >= 3))
        Assert.Equal(3, events.FindAll(Function(e) e = "PropOnTextForward=").Count)
        Assert.Equal(1, events.FindAll(Function(e) e = "PropUncondForward=100").Count)
        ' Setting DND to False while it is already off raises no DND change.
        Assert.DoesNotContain("PropDND=0", events.ToArray())
        ext.Forward(&H0, "", 0)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropUncondForward=")))
        ext.MonitorStop()
    End Sub

    <Fact>
    Public Sub NomadicModeFollowsTheHomeNumber()
        Dim ext As ExtensionItem = TestPbx.Line("bob", "2222")
        Dim events As List(Of String) = MonitoringTests.Monitored(ext)
        ' nomadLogin moves the line to number 102, and PropNomadic reports it. After logout it
        ' reports "local".
        Assert.True(ext.nomadLogin("102"))
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropNomadic=102")))
        Assert.True(ext.nomadLogout())
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropNomadic=local")))
        ' A second logout returns False, and so does the later nomadLogin here.
        Assert.False(ext.nomadLogout())
        Assert.False(ext.nomadLogin("101"))
        ext.MonitorStop()
    End Sub

    <Fact>
    Public Sub CustomPropertiesRaiseTheirChange()
        ' A bare item that is not logged in still keeps custom properties.
        Dim ext As New ExtensionItem
        Dim changes As New List(Of String)
        AddHandler ext.CustomPropertyChange, Sub(ByRef name As String, ByRef value As Object) changes.Add(name & "=" & value.ToString())
        Assert.True(ext.SetCustomProperty("Color", "red"))
        ' Names match without regard to case, so this overwrites "Color". Each set raises the
        ' change with the name spelled as given.
        Assert.True(ext.SetCustomProperty("color", "blue"))
        Assert.Equal("blue", ext.GetCustomProperty("COLOR"))
        Assert.Null(ext.GetCustomProperty("Size"))
        Assert.Equal(New String() {"Color=red", "color=blue"}, changes.ToArray())
    End Sub

End Class

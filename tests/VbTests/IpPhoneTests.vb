Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports ValtaZa

' The IP line: the line whose login the Provider's EdnIP value names starts the VoIP stack
' (stubs/native/UASig.c), polls it for media errors, and works the handset (stubs/audibitlib).
' Every test has that line on a login of its own (ip<port>), with the stack pointed at 127.0.0.1.
Public Class IpPhoneTests
    Implements IDisposable

    ' The stand-in stack's own way in for a message of the device, and its idle state.
    Private Declare Sub HandUAMessage Lib "UASig.dll" (ByRef data As Byte, ByVal length As Integer)
    Private Declare Function VTAIdle Lib "UASig.dll" () As Integer

    Private Const ProviderKey As String = "Software\Lormevan\TSpi_CSTA\Provider"
    Private Const PrefixKey As String = "HKEY_CURRENT_USER\Software\Lormevan\4902\ValtaZa\Settings"
    Private Shared ReadOnly IpLogin As String = "ip" & TestPbx.Port
    Private ReadOnly m_started As New List(Of IpApi)
    Private m_windir As String

    Public Sub New()
        Dim pbx As OxoServer.Pbx = TestPbx.Server.Pbx
        SyncLock pbx
            If pbx.UserByLogin(IpLogin) Is Nothing Then
                Dim u As New OxoServer.User()
                u.Login = IpLogin
                u.Password = "4444"
                u.Number = "103"
                u.Name = "IP phone"
                pbx.Users.Add(u)
            End If
        End SyncLock
        Provider("127.0.0.1", "3", False)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each api As IpApi In m_started
            api.IPSetClose()
            api.Dispose()
        Next
        Registry.CurrentUser.DeleteSubKeyTree("Software\Lormevan\TSpi_CSTA", False)
        SyncLock TestPbx.Server.Pbx
            TestPbx.Server.Pbx.Users.Remove(TestPbx.Server.Pbx.UserByLogin(IpLogin))
        End SyncLock
        audibitlib.HandSet.Present = False
        Environment.SetEnvironmentVariable("WINDIR", Nothing)
        If m_windir IsNot Nothing Then Directory.Delete(m_windir, True)
    End Sub

    ' The IP line's settings: EdnIP is this test's login; the AbersOff key exists or not.
    Private Shared Sub Provider(ByVal ipAddress As String, ByVal codec As String, ByVal abersOff As Boolean)
        Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey(ProviderKey)
        key.SetValue("EdnIP", IpLogin)
        key.SetValue("IpAddress", ipAddress)
        key.SetValue("Codec", codec)
        If abersOff Then key.CreateSubKey("AbersOff").Close() Else key.DeleteSubKey("AbersOff", False)
        key.Close()
    End Sub

    ' A Cstasp.ini with these lines in the Windows directory, where the stack's error texts are.
    Private Sub Ini(ByVal ParamArray lines As String())
        m_windir = Path.Combine(Path.GetTempPath(), "windir-" & TestPbx.Port)
        Directory.CreateDirectory(m_windir)
        File.WriteAllLines(Path.Combine(m_windir, "Cstasp.ini"), lines)
        Environment.SetEnvironmentVariable("WINDIR", m_windir)
    End Sub

    ' A line object that is not logged in, whose IP part the test starts; it is closed at the end.
    Private Function Line(ByVal login As String) As ExtensionItem
        Dim ext As New ExtensionItem
        ext.UserLogin = login
        m_started.Add(ext.IPAPI)
        Return ext
    End Function

    ' The device raises a message: byte 2 is its type, for a media error (153) byte 3 the error.
    Private Shared Sub Hand(ByVal ParamArray message As Byte())
        HandUAMessage(message(0), message.Length)
    End Sub

    ' The values the line's ERROR_VOIP custom property takes, in order.
    Private Shared Function VoipErrors(ByVal ext As ExtensionItem) As List(Of String)
        Dim values As New List(Of String)
        AddHandler ext.CustomPropertyChange, Sub(ByRef name As String, ByRef value As Object)
                                                 If name = "ERROR_VOIP" Then
                                                     SyncLock values
                                                         values.Add(CStr(value))
                                                     End SyncLock
                                                 End If
                                             End Sub
        Return values
    End Function

    ' The PBX reports the line's set out of service, or back in service.
    Private Shared Sub PbxReportsOutOfService(ByVal outOfService As Boolean)
        Dim pbx As OxoServer.Pbx = TestPbx.Server.Pbx
        SyncLock pbx
            pbx.Notify(pbx.UserByLogin(IpLogin), "phone", OxoServer.SoapCodec.Phone, "e_phoneStaticState2",
                       Function(s As OxoServer.PbxSession)
                           Dim e As New PhoneService.PhoneStaticStateEvent2()
                           e.sessionId = s.Id
                           e.content = New PhoneService.AlcStaticState2()
                           e.content.outOfServicePhysic = outOfService
                           Return e
                       End Function)
        End SyncLock
    End Sub

    ' Runs a call that shows a message box on a thread of its own, and returns the box's title and
    ' text once it is on screen; the box is then closed, which ends the call.
    Private Shared Function MessageBoxOf(ByVal show As Action) As String()
        Dim t As New Thread(Sub() show())
        t.Start()
        Dim box As Form = Nothing
        Assert.True(TestPbx.WaitFor(Function()
                                        For Each f As Form In Application.OpenForms
                                            If f.GetType().Name = "MessageBoxForm" Then box = f
                                        Next
                                        Return box IsNot Nothing
                                    End Function))
        ' Mono's message box form keeps its text in msgbox_text.
        Dim text As String = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        Dim title As String = box.Text
        box.BeginInvoke(New MethodInvoker(AddressOf box.Close))
        Assert.True(t.Join(5000))
        Return {title, text}
    End Function

    <Fact>
    Public Sub IpLineStartsStackAndHandsetAndReportsMediaErrorsWithIniTexts()
        Ini("[ENGLISH_STRINGS]", "ERRTYPE_146=2", "ERR_146=Connection failed", "ERRLABEL_146=No answer from the IP board")
        audibitlib.HandSet.Present = True
        Dim ext As ExtensionItem = Nothing
        ' A refused password keeps no line, and leaves the stack free for the right one.
        Dim session As Session = TestPbx.NewSession()
        session.ExtensionItems.Add(IpLogin, "bad", ext)
        Assert.Null(ext)
        Dim log As String = LogTests.Captured(Sub() Assert.Equal(0, session.ExtensionItems.Add(IpLogin, "4444", ext)))
        m_started.Add(ext.IPAPI)
        Assert.Single(Text.RegularExpressions.Regex.Matches(log, "IP API InitTSCIP is Success"))
        Assert.True(ext.IPAPI.IsEdnIP)
        Assert.Contains("IP API SetStack with ABERS start", log)
        Assert.Contains("InitTSCIP begin, Codec is 3 , IP Address is 127.0.0.1", log)
        Assert.Contains("IP API InitTSCIP is Success", log)

        Dim handset As audibitlib.HandSet = ext.IPAPI.MyHandset
        Assert.Equal("IPPhoneForm", Control.FromHandle(New IntPtr(handset.CaptureWindow)).GetType().Name)
        Assert.False(handset.OffHook)

        Dim errors As List(Of String) = VoipErrors(ext)
        Hand(0, 0, 153, 146)
        Assert.True(TestPbx.WaitFor(Function() errors.Count > 0))
        Assert.Equal("153#146#2#Connection failed#No answer from the IP board", errors(0))

        ext.IPAPI.IPSetClose()
        Assert.Equal(0, handset.CaptureWindow)
        Assert.Null(ext.IPAPI.MyHandset)
        ' The stack was closed: it starts again, where a running one answers 148.
        Assert.Equal(0, ext.IPAPI.StartIpApi(IpLogin))
    End Sub

    <Fact>
    Public Sub StartIpApiAnswersTheStacksCodesAndAFailedStartKeepsNoLine()
        Dim first As ExtensionItem = Line(IpLogin)
        Dim code As Integer = -1
        Assert.True(first.IPAPI.IPSetInit(code))
        Assert.Equal(0, code)
        Assert.Equal(IpApi.ipApiError.ErrorTscipAlreadyInitialized, CType(Line(IpLogin).IPAPI.StartIpApi(IpLogin), IpApi.ipApiError))
        first.IPAPI.IPSetClose()

        ' No IP address: the stack finds no IP board, and ExtensionItems.Add keeps no line.
        Provider("", "3", False)
        Dim session As Session = TestPbx.NewSession()
        Dim ext As ExtensionItem = Nothing
        Assert.Equal(IpApi.ipApiError.ErrorIplanNotFound, CType(session.ExtensionItems.Add(IpLogin, "4444", ext), IpApi.ipApiError))
        Assert.Null(ext)
        Assert.Equal(0, session.ExtensionItems.Count)

        ' A codec that Val cannot hold throws inside StartIpApi.
        Provider("127.0.0.1", "1e400", False)
        Dim broken As ExtensionItem = Line(IpLogin)
        Assert.Equal(IpApi.ipApiError.ErrorIpApiInternal, CType(broken.IPAPI.StartIpApi(IpLogin), IpApi.ipApiError))
        Assert.Equal(0L, broken.IPAPI.m_Hlibrary)

        ' No stack on the machine.
        Provider("127.0.0.1", "3", False)
        Dim stack As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "libUASig.so")
        File.Move(stack, stack & ".away")
        Try
            Assert.Equal(IpApi.ipApiError.ErrorLoadUaSig, CType(Line(IpLogin).IPAPI.StartIpApi(IpLogin), IpApi.ipApiError))
        Finally
            File.Move(stack & ".away", stack)
        End Try
    End Sub

    <Fact>
    Public Sub AbersOffKeyChoosesTheStackAndCodecsOutsideZeroToTenBecomeZero()
        Dim cases(,) As String = {{"10", "10", "ABERS"}, {"11", "0", "IP_API"}, {"-1", "0", "ABERS"}}
        For i As Integer = 0 To cases.GetUpperBound(0)
            Provider("127.0.0.1", cases(i, 0), cases(i, 2) = "IP_API")
            Dim ext As ExtensionItem = Line(IpLogin)
            Dim log As String = LogTests.Captured(Sub() Assert.True(ext.IPAPI.IPSetInit(0)))
            Assert.Contains("IP API SetStack with " & cases(i, 2) & " start", log)
            Assert.Contains("InitTSCIP begin, Codec is " & cases(i, 1) & " ,", log)
            Assert.Contains("IP API InitTSCIP is Success", log)
            ext.IPAPI.IPSetClose()
        Next

        ' Any other line starts no stack and no handset, and IPSetInit still succeeds.
        audibitlib.HandSet.Present = True
        Dim other As ExtensionItem = Line("alice")
        Dim code As Integer = -1
        Dim otherLog As String = LogTests.Captured(Sub() Assert.True(other.IPAPI.IPSetInit(code)))
        Assert.Equal(0, code)
        Assert.False(other.IPAPI.IsEdnIP)
        Assert.Equal(0L, other.IPAPI.m_Hlibrary)
        Assert.Null(other.IPAPI.MyHandset)
        Assert.DoesNotContain("InitTSCIP", otherLog)
        ' A line without a login starts nothing and fails.
        Assert.False(New ExtensionItem().IPAPI.IPSetInit(0))
    End Sub

    <Fact>
    Public Sub StackMessagesAreDroppedWhileTheLineIsOutOfService()
        Dim ext As ExtensionItem = TestPbx.Line(IpLogin, "4444")
        m_started.Add(ext.IPAPI)
        Dim events As List(Of String) = MonitoringTests.Monitored(ext)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropConnectionState=StateInService")))
        Assert.False(ext.IPAPI.m_DeleteIpApiMsg)
        Dim errors As List(Of String) = VoipErrors(ext)

        PbxReportsOutOfService(True)
        Assert.True(TestPbx.WaitFor(Function() events.Contains("PropConnectionState=StateOutOfService")))
        Assert.True(ext.IPAPI.m_DeleteIpApiMsg)
        Hand(0, 0, 153, 146)
        Assert.True(TestPbx.WaitFor(Function() VTAIdle() <> 0))

        PbxReportsOutOfService(False)
        Assert.True(TestPbx.WaitFor(Function() Not ext.IPAPI.m_DeleteIpApiMsg))
        ' "Connected" (151) is no error; without Cstasp.ini the code's own texts stand.
        Hand(0, 0, 151)
        Hand(0, 0, 153, 145)
        Assert.True(TestPbx.WaitFor(Function() errors.Count > 0))
        Assert.Equal({"153#145#4#N/A#N/A"}, errors.ToArray())

        ' Stopped and monitored again ten times: each stop logs out and closes the stack, each
        ' Monitor starts it again.
        For i As Integer = 1 To 10
            Dim sessionId As String = ext.session.SessionID
            ext.MonitorStop()
            Assert.Equal(i, MonitoringTests.Count(events, "MonitoringStop"))
            Assert.Null(TestPbx.Server.Pbx.Session(sessionId))
            Assert.Null(ext.IPAPI.MyHandset)
            Assert.True(ext.Monitor(ExtensionItem.aocMonitorModes.DiallerInSysTray))
            Assert.True(TestPbx.WaitFor(Function() MonitoringTests.Count(events, "Monitoring") = i + 1))
            Assert.NotNull(ext.IPAPI.MyHandset)
        Next
        ext.MonitorStop()
    End Sub

    <Fact>
    Public Sub ForcePrefixLevelGoesInTheHighByteOfTheTranslateOption()
        Dim ext As ExtensionItem = Line("alice")
        ext.TranslateOption = &H12S
        ext.IPAPI.SetForcePrefix(5)
        Assert.Equal(&H512S, ext.TranslateOption)
        Assert.Throws(Of OverflowException)(Sub() ext.IPAPI.SetForcePrefix(128))

        ' IPSetInit applies the level the settings hold.
        Dim before As Object = Registry.GetValue(PrefixKey, "AddOutsidePrefixOverNDigits", Nothing)
        Try
            Registry.SetValue(PrefixKey, "AddOutsidePrefixOverNDigits", "7")
            ext.TranslateOption = &H12S
            Assert.True(ext.IPAPI.IPSetInit(0))
        Finally
            Registry.SetValue(PrefixKey, "AddOutsidePrefixOverNDigits", If(before, "0"))
        End Try
        Assert.Equal(&H712S, ext.TranslateOption)
    End Sub

    <Fact>
    Public Sub HandsetFollowsRingingAndHookAndTestWaveFailsOnAClosedStack()
        audibitlib.HandSet.Present = True
        Dim ext As ExtensionItem = Line(IpLogin)
        Assert.True(ext.IPAPI.IPSetInit(0))
        Dim handset As audibitlib.HandSet = ext.IPAPI.MyHandset
        Assert.True(ext.IPAPI.NotifyRingingState(True))
        Assert.True(handset.Ringing)
        ' No call is connected: the test wave decides, and the running stack plays it.
        Assert.True(ext.IPAPI.OffHookHandset("test"))
        Assert.True(handset.OffHook)
        Assert.True(ext.IPAPI.OnHookHandset())
        Assert.False(handset.OffHook)
        ' Lifted with no call to answer, the handset is put back on hook.
        ext.IPAPI.OffHookHandset("test")
        handset.PressHookSwitch(True)
        Assert.False(handset.OffHook)
        Assert.False(ext.IPAPI.m_bHooKbyHandset)

        ext.IPAPI.IPSetClose()
        Assert.False(ext.IPAPI.OffHookHandset("test"))

        ' A line on a physical set has nothing to lift.
        Dim other As ExtensionItem = Line("alice")
        Assert.True(other.IPAPI.IPSetInit(0))
        Assert.True(other.IPAPI.OffHookHandset("test"))
        Assert.True(other.IPAPI.NotifyRingingState(True))
    End Sub

    <Fact>
    Public Sub ErrorDialogsShowTheIniTextsOrTheCodesOwn()
        Ini("[ENGLISH_STRINGS]", "ERRTYPE_99=3", "ERR_99=Media failure", "ERRLABEL_153=Voice path broken", "ERRLABEL_99=Test wave failed")
        Dim ext As ExtensionItem = Line(IpLogin)
        Assert.True(ext.IPAPI.IPSetInit(0))
        ' DisplayError reads ERRTYPE_ and ERR_ under the hex code, ERRLABEL_ under the decimal one.
        Assert.Equal({"Line " & IpLogin, "Voice path broken" & vbCrLf & "  Media failure - 0x869  (3)"}, MessageBoxOf(Sub() ext.IPAPI.DisplayError(153)))

        ' A stack that is not running fails the test wave with a media error (153).
        ext.IPAPI.IPSetClose()
        Dim ret As Integer
        Assert.Equal({"Line " & IpLogin, "Test wave failed" & vbCrLf & "  Media failure - 0x869  (1)"}, MessageBoxOf(Sub() ret = ext.IPAPI.TestingWave()))
        Assert.Equal(153, ret)

        Environment.SetEnvironmentVariable("WINDIR", Nothing)
        Assert.Equal({"Line " & IpLogin, "N/A" & vbCrLf & "  N/A - 0x862  (4)"}, MessageBoxOf(Sub() ext.IPAPI.DisplayError(146)))
    End Sub

    <Fact>
    Public Sub HookOffAnswersTheRingingCallAndHookOnClearsIt()
        audibitlib.HandSet.Present = True
        Dim ip As ExtensionItem = TestPbx.Line(IpLogin, "4444")
        m_started.Add(ip.IPAPI)
        MonitoringTests.Monitored(ip)
        Dim bob As ExtensionItem = TestPbx.Line("bob", "2222")
        MonitoringTests.Monitored(bob)
        Dim handset As audibitlib.HandSet = ip.IPAPI.MyHandset
        Assert.NotNull(bob.CallItems.MakeCall("103"))
        Assert.True(TestPbx.WaitFor(Function() ip.CallItems.Count = 1 AndAlso ip.CallItems.CurrentCallEntryID IsNot Nothing AndAlso ip.CallItems(ip.CallItems.CurrentCallEntryID).State = CallItem.aocCallStates.CallStateAlerting))

        handset.PressHookSwitch(True)
        Assert.True(ip.IPAPI.m_bHooKbyHandset)
        Assert.True(TestPbx.WaitFor(Function() ip.CallItems(ip.CallItems.CurrentCallEntryID).State = CallItem.aocCallStates.CallStateConnected))

        handset.PressHookSwitch(False)
        Assert.True(TestPbx.WaitFor(Function() ip.CallItems.Count = 0 AndAlso bob.CallItems.Count = 0))
        Assert.Empty(TestPbx.Server.Pbx.UserByLogin(IpLogin).Calls)
        ip.MonitorStop()
        bob.MonitorStop()
    End Sub

End Class

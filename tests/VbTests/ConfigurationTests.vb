Imports Microsoft.Win32
Imports ValtaZa

Public Class ConfigurationTests

    ''' <summary>
    ''' The three keys under the current user that the configuration reads: the line's settings
    ''' (this key also holds the session id), the switch, and the preferences.
    ''' </summary>
    Private Const AocPhone As String = "Software\Lormevan\4902\AOCPhone\Settings"
    Private Const Switch As String = "Software\Lormevan\TSpi_CSTA"
    Private Const Preference As String = "Software\Lormevan\4902\ValtaZa\Preference"

    ' Writes name/value pairs under a key of the current user
    Private Shared Sub Values(ByVal path As String, ByVal ParamArray pairs() As String)
        ' CreateSubKey opens the key or creates it. The pairs must come as name then value with an
        ' even count, because each pass reads two items.
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(path)
            For i As Integer = 0 To pairs.Length - 1 Step 2
                key.SetValue(pairs(i), pairs(i + 1))
            Next
        End Using
    End Sub

    ' Removes the three keys the configuration reads
    Private Shared Sub Clear()
        ' Passing False lets DeleteSubKeyTree skip a key that does not exist, so Clear also works
        ' on a profile with none of these keys.
        For Each path As String In {AocPhone, Switch, Preference}
            Registry.CurrentUser.DeleteSubKeyTree(path, False)
        Next
    End Sub

    <Fact>
    Public Sub AocConfigLoadsItsValuesAndKeepsTheSessionIdInTheRegistry()
        Clear()
        Values(AocPhone, "CSLogin", "alice", "MBPKEY", "1111", "CurrentEDN", "100", "CSIpAddress", "10.0.0.5", "CSPort", "8085")
        Values(Switch, "SwitchName", "oxo1")
        Values(Preference, "Preferred Line", "Line 100")
        Dim config As New AocConfig
        Assert.Equal("alice", config.UserLogin)
        Assert.Equal("1111", config.UserPassword)
        Assert.Equal("oxo1", config.ProviderSwitchInfo)
        Assert.Equal("Line 100", config.LineName)
        ' With a "Preferred Line" name stored, PreferredLine is 1. The next test shows it is -1
        ' when no name is stored.
        Assert.Equal(1, config.PreferredLine)
        Assert.Equal("100", config.LineAddress)
        Assert.Equal("10.0.0.5", config.CSIPAddress)
        Assert.Equal("8085", config.CSPort)
        ' Nothing is stored for an associated line, and it reads as -1.
        Assert.Equal(-1, config.AssociatedLine)

        ' The setter writes straight to the CSSessionID value, which the next assert reads back
        ' from the registry.
        config.CurrentCSSessionId = "s-1"
        Assert.Equal("s-1", Registry.CurrentUser.OpenSubKey(AocPhone).GetValue("CSSessionID"))
        ' Read again on each get: a value written by another process is seen
        Values(AocPhone, "CSSessionID", "s-2")
        Assert.Equal("s-2", config.CurrentCSSessionId)
    End Sub

    <Fact>
    Public Sub CsPropertySavesAndReadsItsValueAndMissingValuesAreNothing()
        Clear()
        ' This overload takes a value and True, and SaveReg writes that value under the key.
        Call New cCSProperty(AocPhone, "CSPort", "8085", True).SaveReg()
        ' This overload takes no value, so RegValueData is filled only by ReadReg.
        Dim port As New cCSProperty(AocPhone, "CSPort", False)
        port.ReadReg()
        Assert.Equal("8085", port.RegValueData)
        ' A missing value reads as Nothing, which SaveReg does not write
        Dim missing As New cCSProperty(AocPhone, "Missing", "x", True)
        missing.ReadReg()
        Assert.Null(missing.RegValueData)
        ' RegValueData is Nothing after reading a missing value, so this SaveReg must leave the
        ' value absent.
        missing.SaveReg()
        Assert.Null(Registry.CurrentUser.OpenSubKey(AocPhone).GetValue("Missing"))
        ' Without a preferred line name the configuration has no preferred line
        Dim config As New AocConfig
        Assert.Null(config.UserLogin)
        Assert.Equal(-1, config.PreferredLine)
    End Sub

    <Fact>
    Public Sub ProxySettingsFollowTheConfigFileAndTheGivenParameters()
        ' The directory name carries the test PBX's port, so each test server gets a directory of
        ' its own.
        Dim dir As String = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "proxyconf-" & TestPbx.Port)).FullName
        Dim conf As String = IO.Path.Combine(dir, "valtaZa.dll.config")
        Dim before As String = IO.Directory.GetCurrentDirectory()
        ' ProxySettings reads the config file from the current directory, so the directory is
        ' switched here and restored in Finally.
        IO.Directory.SetCurrentDirectory(dir)
        Try
            ' A customized proxy with no port and no bypasslocal flag: the address's own port
            IO.File.WriteAllText(conf, "<configuration><assemblySettings><add key=""usedefaultproxy"" value=""false""/>" &
                                 "<add key=""usecustomizedproxy"" value=""true""/><add key=""proxyaddress"" value=""proxy.local""/></assemblySettings></configuration>")
            Dim settings As New ValtaZa.Configuration.ProxySettings
            ' With no port in the address, Uri uses the scheme's default, which ToString omits.
            Assert.Equal("http://proxy.local/", settings.Proxy.Address.ToString())

            Assert.True(settings.SetProxyParameters("proxy.local", 3128, "user", "pw"))
            Assert.Equal("user", CType(settings.Proxy.Credentials, Net.NetworkCredential).UserName)
        Finally
            ' This is restored first so the directory is no longer the current one when it is
            ' deleted.
            IO.Directory.SetCurrentDirectory(before)
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

End Class

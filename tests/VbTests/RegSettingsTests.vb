Imports Microsoft.Win32
Imports aocutils

''' <summary>
''' Tests of CRegSettings, which keeps values under the current user at Software, then the company,
''' the application and the section. Each test checks the registry directly as well as through the
''' class's own getters.
''' </summary>
Public Class RegSettingsTests

    ''' <summary>
    ''' These handles are passed to the methods that take an explicit root key. The
    ''' EmptyOrBlankParts test shows that hKey falls back to the HKCU value.
    ''' </summary>
    Private Const HKCU As Integer = &H80000001
    Private Const HKLM As Integer = &H80000002

    ' A settings object on an application key of its own under Software\Lormevan.
    Private Shared Function Settings(ByVal app As String) As CRegSettings
        Dim reg As New CRegSettings
        reg.AppName = app
        ' The application key is removed first, so no test sees values left by an earlier run.
        ' With False, a missing key raises no error.
        Registry.CurrentUser.DeleteSubKeyTree("Software\Lormevan\" & app, False)
        Return reg
    End Function

    <Fact>
    Public Sub SavesReadsAndDeletesUnderCompanyAndApplication()
        Dim reg As CRegSettings = Settings("RegJob")
        Assert.True(reg.SaveSetting("General", "Login", "bob"))
        Assert.Equal("bob", Registry.CurrentUser.OpenSubKey("Software\Lormevan\RegJob\General").GetValue("Login"))
        Assert.Equal("bob", reg.GetSetting("General", "Login", "none"))
        Assert.True(reg.DeleteSetting("General", "Login"))
        Assert.Equal("none", reg.GetSetting("General", "Login", "none"))

        ' This saves under RegJob2, not under reg.AppName. The two-argument reads that follow
        ' still find the value, so these asserts expect the HKey call to leave the object on
        ' RegJob2.
        Assert.True(reg.SaveSettingToHKey(HKCU, "RegJob2", "Line", "Port", "8080"))
        Assert.Equal("8080", reg.GetSettingFromHKey(HKCU, "RegJob2", "Line", "Port"))
        ' GetSettingLongFromHKey gives the text "8080", while GetSettingLong gives the number.
        Assert.Equal("8080", reg.GetSettingLongFromHKey(HKCU, "RegJob2", "Line", "Port"))
        Assert.Equal(8080, reg.GetSettingLong("Line", "Port"))
        ' A missing value reads as -1 when no default is given. Given the default "5", it reads as
        ' 5.
        Assert.Equal(-1, reg.GetSettingLong("Line", "Missing"))
        Assert.Equal(5, reg.GetSettingLong("Line", "Missing", "5"))
        ' A stored numeric zero is a value, not a missing one
        Registry.CurrentUser.OpenSubKey("Software\Lormevan\RegJob2\Line", True).SetValue("Zero", 0)
        Assert.Equal(0, reg.GetSettingLong("Line", "Zero"))
        Assert.Equal("0", reg.GetSetting("Line", "Zero", "none"))
        Assert.True(reg.bGetSetting("Line", "Port"))
        Assert.Equal(8080S, reg.iGetSetting("Line", "Port"))
        Assert.True(reg.DeleteKey(HKCU, "RegJob2", "Line", "Port"))
        ' Deleting a value from a section that does not exist still reports success.
        Assert.True(reg.DeleteKey(HKCU, "RegJob2", "NoSuchSection", "Port"))
        Assert.Equal("", reg.GetSetting("Line", "Port"))
        Assert.True(reg.IsUserAdmin(HKCU, "RegJob2", "Line"))
    End Sub

    <Fact>
    Public Sub EmptyOrBlankPartsFallBackOrAreTrimmed()
        Dim reg As CRegSettings = Settings("RegTrim")
        ' An empty company falls back to the default and a padded one is trimmed. An empty AppName
        ' and a Nothing MSubKey fall back in the same way.
        reg.Company = ""
        Assert.Equal("Lormevan", reg.Company)
        reg.Company = "  Other  "
        Assert.Equal("Other", reg.Company)
        reg.MSubKey = Nothing
        Assert.Equal("Software", reg.MSubKey)
        reg.AppName = ""
        Assert.Equal("aocutils", reg.AppName)
        ' The number 5 is not one of the known root keys, so hKey falls back to HKCU.
        reg.hKey = 5
        Assert.Equal(CType(HKCU, CRegSettings.CST_HKEY), reg.hKey)
    End Sub

    <Fact>
    Public Sub StarIsTheDefaultValueAndEmptySettingDeletes()
        Dim reg As CRegSettings = Settings("RegStar")
        ' The value name "*" maps to the key's unnamed default value, as the direct read with ""
        ' shows.
        reg.SaveSetting("S", "*", "default text")
        Assert.Equal("default text", Registry.CurrentUser.OpenSubKey("Software\Lormevan\RegStar\S").GetValue(""))
        Assert.Equal("default text", reg.GetSetting("S", "*"))
        Assert.True(reg.DeleteSetting("S", "*"))
        Assert.Equal("gone", reg.GetSetting("S", "*", "gone"))
        reg.SaveSetting("S", "*", "again")
        ' Saving empty text deletes the value rather than storing "". It reports True even when
        ' nothing is left to delete.
        Assert.True(reg.SaveSetting("S", "*", ""))
        Assert.Equal("gone", reg.GetSetting("S", "*", "gone"))
        reg.SaveSetting("S", "*", "third")
        Assert.True(reg.DeleteKey(HKCU, "RegStar", "S", "*"))
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Lormevan\RegStar\S").GetValue(""))
        reg.SaveSetting("S", "V", "x")
        reg.SaveSetting("S", "V", "")
        Assert.Null(Registry.CurrentUser.OpenSubKey("Software\Lormevan\RegStar\S").GetValue("V"))
        Assert.Equal("dflt", reg.GetSetting("S", "V", "dflt"))
        Assert.True(reg.SaveSetting("S", "V", ""))
    End Sub

    <Fact>
    Public Sub IntegerAndBooleanReadingRules()
        Dim reg As CRegSettings = Settings("RegScan")
        ' Pairs of stored text and the Short that iGetSetting is expected to give. "-42abc" gives
        ' -42 and "1-2" gives 12, while the leading space in " 7" gives 0. "40000" gives 4000
        ' because a fifth digit would pass 32767, and "-40000" gives -4000.
        Dim cases(,) As String = {{"-42abc", "-42"}, {"1-2", "12"}, {" 7", "0"}, {"+5", "5"}, {"40000", "4000"}, {"-40000", "-4000"}}
        For i As Integer = 0 To cases.GetUpperBound(0)
            reg.SaveSetting("S", "N", cases(i, 0))
            Assert.Equal(CShort(cases(i, 1)), reg.iGetSetting("S", "N"))
        Next
        Assert.Equal(9S, reg.iGetSetting("S", "Missing", 9))
        reg.SaveSetting("S", "B", "false")
        ' The text "false" still reads as True, and "0 yes" reads as False. A missing value takes
        ' the default 1, which reads as True.
        Assert.True(reg.bGetSetting("S", "B"))
        reg.SaveSetting("S", "B", "0 yes")
        Assert.False(reg.bGetSetting("S", "B", 1))
        Assert.True(reg.bGetSetting("S", "Missing", 1))
    End Sub

    <Fact>
    Public Sub ReadsADwordThroughTheWin32Call()
        Dim path As String = "Software\Microsoft\Windows\CurrentVersion\Telephony\Locations"
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(path)
            key.SetValue("CurrentID", 7, RegistryValueKind.DWord)
        End Using
        Dim reg As New CRegSettings
        ' The DWORD comes back as a Long. A missing value and a missing key both give -1.
        Assert.Equal(7L, reg.GetDwordRegistryValue(HKLM, path, "CurrentID"))
        Assert.Equal(-1L, reg.GetDwordRegistryValue(HKLM, path, "NoSuchValue"))
        Assert.Equal(-1L, reg.GetDwordRegistryValue(HKLM, path & "\NoSuchKey", "CurrentID"))
        ' A current location with no Location key would break number translation in later tests
        Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(path, True)
            key.DeleteValue("CurrentID")
        End Using
    End Sub

End Class

Imports Microsoft.Win32
Imports ValtaZa

' The library in an application domain of its own: TapiSingleton reads the dialing settings once
' per domain, so each case starts a fresh one after writing its location.
Public Class Dialing
    Inherits MarshalByRefObject

    Public Shared Function Fresh() As Dialing
        Dim domain As AppDomain = AppDomain.CreateDomain("dialing", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Return CType(domain.CreateInstanceAndUnwrap(GetType(Dialing).Assembly.FullName, GetType(Dialing).FullName), Dialing)
    End Function

    ' Each number in turn assigned to one new Address; after each, "canonical / dialable /
    ' network / origin", the results joined by " | ".
    Public Function Numbers(ByVal origin As Integer, ByVal ParamArray values() As String) As String
        Dim a As New Address
        Dim results As New Collections.Generic.List(Of String)
        For Each value As String In values
            a.Number(origin) = value
            results.Add(String.Format("{0} / {1} / {2} / {3}", a.CanonicalNumber, a.DialableNumber, a.NetworkNumber, a.Origin))
        Next
        Return String.Join(" | ", results)
    End Function

    ' SetNumber, then TranslateAddress again: "result: canonical / dialable"
    Public Function SetAndTranslate(ByVal origin As Integer, ByVal value As String) As String
        Dim a As New Address
        a.SetNumber(origin, value)
        Dim result As Boolean = a.TranslateAddress()
        Return String.Format("{0}: {1} / {2}", result, a.CanonicalNumber, a.DialableNumber)
    End Function

    ' Two numbers on one Address, emptied between them: "canonical / dialable" of the second
    Public Function AfterEmpty(ByVal origin As Integer, ByVal first As String, ByVal second As String) As String
        Dim a As New Address
        a.Number(origin) = first
        a.Empty()
        a.Number(origin) = second
        Return String.Format("{0} / {1}", a.CanonicalNumber, a.DialableNumber)
    End Function

    ' ExtensionItem.TranslateAddress into a new Address: "result: canonical / dialable"
    Public Function ThroughExtension(ByVal value As String) As String
        Dim a As New Address
        Dim result As Boolean = New ExtensionItem().TranslateAddress(value, a)
        Return String.Format("{0}: {1} / {2}", result, a.CanonicalNumber, a.DialableNumber)
    End Function

    ' An extension's telephony settings: country, area, outside access, long distance, inter-area
    Public Function Settings() As String
        Dim e As New ExtensionItem
        Return String.Join(",", e.CountryCode, e.AreaCode, e.OutsideAccess, e.LongDistanceAccess, e.InterAreaPrefix)
    End Function
End Class

Public Class NumberTranslationTests

    Private Const Outbound As Integer = Address.lanralinAddressCallOrigin.OriginOutbound
    Private Const Internal As Integer = Address.lanralinAddressCallOrigin.OriginInternal
    Private Const External As Integer = Address.lanralinAddressCallOrigin.OriginExternal
    Private Const User As Integer = Address.lanralinAddressCallOrigin.OriginUser
    Private Const Telephony As String = "Software\Microsoft\Windows\CurrentVersion\Telephony"
    Private Const SettingsKey As String = "Software\Lormevan\4902\ValtaZa\Settings"
    Private Const Paris As Integer = 1
    Private Const NewYork As Integer = 2

    ' The Country List (France, the United Kingdom, the United States with the rules Windows has
    ' for them), the locations Paris and New York, the given one current (0: none), and the
    ' library started afresh. The outside-prefix and FORCELD settings are cleared.
    Private Shared Function LibraryAt(ByVal current As Integer) As Dialing
        Registry.LocalMachine.DeleteSubKeyTree(Telephony, False)
        Country(33, "G", "0FG", "00EFG")
        Country(44, "G", "0FG", "00EFG")
        Country(1, "G", "1FG", "011EFG")
        Location(Paris, 33, "1", "0", "0")
        Location(NewYork, 1, "212", "9", "8")
        If current <> 0 Then
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(Telephony & "\Locations")
                key.SetValue("CurrentID", current, RegistryValueKind.DWord)
            End Using
        End If
        Setting("AddOutsidePrefixOverNDigits", Nothing)
        Setting("FORCELD", Nothing)
        Return Dialing.Fresh()
    End Function

    Private Shared Sub Country(ByVal code As Integer, ByVal sameArea As String, ByVal longDistance As String, ByVal international As String)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(Telephony & "\Country List\" & code)
            key.SetValue("CountryCode", code, RegistryValueKind.DWord)
            key.SetValue("SameAreaRule", sameArea)
            key.SetValue("LongDistanceRule", longDistance)
            key.SetValue("InternationalRule", international)
        End Using
    End Sub

    ' The outside access, and the access for long-distance calls
    Private Shared Sub Location(ByVal id As Integer, ByVal country As Integer, ByVal area As String, ByVal access As String, ByVal longDistance As String)
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(Telephony & "\Locations\Location" & id)
            key.SetValue("ID", id, RegistryValueKind.DWord)
            key.SetValue("Country", country, RegistryValueKind.DWord)
            key.SetValue("AreaCode", area)
            key.SetValue("OutsideAccess", access)
            key.SetValue("LongDistanceAccess", longDistance)
        End Using
    End Sub

    ' A ValtaZa setting of the current user; Nothing removes it
    Private Shared Sub Setting(ByVal name As String, ByVal value As String)
        Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(SettingsKey)
            If value Is Nothing Then key.DeleteValue(name, False) Else key.SetValue(name, value)
        End Using
    End Sub

    <Fact>
    Public Sub NumbersFromParisAreMadeCanonicalAndDialableByTheCurrentLocation()
        Dim tel As Dialing = LibraryAt(Paris)
        ' National: the 0 becomes +33; TAPI dials it by the long-distance rule after the outside
        ' access, which the network number drops again
        Assert.Equal($"+33 123456789 / 00123456789 / 0123456789 / {Outbound Or External}", tel.Numbers(Outbound, "01 23 45 67 89"))
        ' Another country, after 00
        Assert.Equal($"+44 2079460018 / 000442079460018 / 00442079460018 / {Outbound Or External}", tel.Numbers(Outbound, "00 44 20 7946 0018"))
        ' Internal short number: left as it is
        Assert.Equal($"123 / 123 / 123 / {Outbound Or Internal}", tel.Numbers(Outbound, "123"))
        ' In brackets, through SetNumber; translated again, it stays the same
        Assert.Equal("True: +33 123456789 / 00123456789", tel.SetAndTranslate(Outbound, "[01 23 45 67 89]"))
        Assert.Equal("True: +33 123456789 / 00123456789", tel.ThroughExtension("01 23 45 67 89"))
    End Sub

    <Fact>
    Public Sub FrenchRulesTakeTheOutsideAccessNineAndTenDigitsAndCountryCodes()
        Dim tel As Dialing = LibraryAt(Paris)
        ' Dialled by the user with the outside access: the access goes; the User bit is not kept
        Assert.Equal($"+33 123456789 / 00123456789 / 0123456789 / {Outbound Or External}", tel.Numbers(Outbound Or User, "0 01 23 45 67 89"))
        ' Nine digits lacking the 0 are national; nine led by the outside access are left as they are
        Assert.Equal($"+33 123456789 / 00123456789 / 0123456789 / {Outbound Or External}", tel.Numbers(Outbound, "123456789"))
        Assert.Equal($"012345678 / 012345678 / 012345678 / {Outbound}", tel.Numbers(Outbound, "012345678"))
        ' Fewer than five digits after the country code is no international number
        Assert.Equal("False: 00441234 / 00441234", tel.SetAndTranslate(Outbound, "0044 1234"))
        ' A canonical number passes; a space is put after its country code
        Assert.Equal("True: +33 123456789 / 00123456789", tel.SetAndTranslate(Outbound, "+33123456789"))
        ' A country code alone passes as it is
        Assert.Equal("True: +33 / 00", tel.SetAndTranslate(Outbound, "+33"))
        ' A 36xx service number is external and takes the outside access once
        Assert.Equal($"03612 / 03612 / 3612 / {Outbound Or External}", tel.Numbers(Outbound, "3612"))
    End Sub

    <Fact>
    Public Sub TAndPPrefixesStayOutOfTheCanonicalNumber()
        Dim tel As Dialing = LibraryAt(Paris)
        ' T with digits only stays in the dialable number; the canonical one also loses the
        ' outside access after it
        Assert.Equal($"123 / 0123 / 0123 / {Outbound Or Internal}", tel.Numbers(Outbound, "T0123"))
        ' Followed by a separator, P is dropped from the number itself
        Assert.Equal($"0123 / 0123 / 0123 / {Outbound}", tel.Numbers(Outbound, "P01 23"))
    End Sub

    <Fact>
    Public Sub OtherCountriesRulesFromNewYork()
        Dim tel As Dialing = LibraryAt(NewYork)
        ' Every setting comes from the location
        Assert.Equal("1,212,9,8,1", tel.Settings())
        ' A number with its area in brackets is canonical in the country of the location; the
        ' same area is dialled by the same-area rule
        Assert.Equal($"+1 (212)555-1234 / 95551234 / 5551234 / {Outbound Or External}", tel.Numbers(Outbound, "(212) 555-1234"))
        ' 00 and a known country code: by the international rule
        Assert.Equal($"+33 123456789 / 901133123456789 / 01133123456789 / {Outbound Or External}", tel.Numbers(Outbound, "00 33 1 23 45 67 89"))
        ' Wholly in brackets: stripped, so an external number routed as it is after the access
        Assert.Equal($"95551234 / 95551234 / 5551234 / {Outbound Or External}", tel.Numbers(Outbound, "(5551234)"))
        Assert.Equal($"1234 / 1234 / 1234 / {Outbound Or Internal}", tel.Numbers(Outbound, "1234"))
        ' FORCELD dials even the same area by the long-distance rule
        Setting("FORCELD", "1")
        Assert.Equal("True: +1 (212)555-1234 / 912125551234", tel.SetAndTranslate(Outbound, "(212) 555-1234"))
        ' ... also after the Address is emptied
        Assert.Equal("+1 (212)555-1234 / 912125551234", tel.AfterEmpty(Outbound, "(212) 555-1234", "(212) 555-1234"))
        Setting("FORCELD", Nothing)
    End Sub

    <Fact>
    Public Sub OutsideAccessIsAddedByMinExternalAddressSize()
        Dim tel As Dialing = LibraryAt(NewYork)
        ' No setting: over five digits is external, and both numbers take the access
        Assert.Equal($"95551234 / 95551234 / 5551234 / {Outbound Or External}", tel.Numbers(Outbound, "5551234"))
        ' ... but not a number the user dialled
        Assert.Equal($"5551234 / 5551234 / 5551234 / {Outbound Or External}", tel.Numbers(Outbound Or User, "5551234"))
        ' Set: the limit between internal and external, the access on the dialable number only
        Setting("AddOutsidePrefixOverNDigits", "7")
        Assert.Equal($"5551234 / 5551234 / 5551234 / {Outbound Or Internal}", tel.Numbers(Outbound, "5551234"))
        Setting("AddOutsidePrefixOverNDigits", "6")
        Assert.Equal($"5551234 / 95551234 / 5551234 / {Outbound Or External}", tel.Numbers(Outbound, "5551234"))
        Setting("AddOutsidePrefixOverNDigits", Nothing)
    End Sub

    <Fact>
    Public Sub WithoutCurrentLocationFrenchDefaultsServeAndTheNumberIsNotDialledByTapi()
        Dim tel As Dialing = LibraryAt(0)
        Assert.Equal("33,,0,0,0", tel.Settings())
        ' Neither TAPI nor the helper can translate, so the dialable number stays as entered
        Assert.Equal($"+33 123456789 / 0123456789 / 123456789 / {Outbound Or External}", tel.Numbers(Outbound, "01 23 45 67 89"))
    End Sub

    <Fact>
    Public Sub EmptyOrUnusableNumbersClearTheAddress()
        Dim tel As Dialing = LibraryAt(Paris)
        ' On a new Address, an empty number with no origin changes nothing
        Assert.Equal(" /  /  / 0", tel.Numbers(0, ""))
        ' Emptied, or made only of characters that cannot be dialled, the number clears all forms
        Assert.Equal($"123 / 123 / 123 / {Outbound Or Internal} |  /  /  / {Outbound} |  /  /  / {Outbound}", tel.Numbers(Outbound, "123", "", "xyz"))
        ' Through an extension, the raw input stands in for an empty form
        Assert.Equal("True: xyz / ", tel.ThroughExtension("xyz"))
    End Sub

End Class

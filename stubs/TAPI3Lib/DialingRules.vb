' Stand-in for the dialing rules of the Windows telephony service, shared by the TAPI 3 stand-in
' and the acttllib replacement. Dialing locations and country rules are read where Windows keeps
' them (HKLM\Software\Microsoft\Windows\CurrentVersion\Telephony), and a canonical number
' "+CC (AREA) NUMBER" is turned into a dialable string by the rules of the current location.
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("acttllib")>

Friend Module DialingRules

    Friend Const TelephonyKey As String = "Software\Microsoft\Windows\CurrentVersion\Telephony"
    ' HRESULTs the callers test: invalid country code; no dialing location set up
    Friend Const E_INVALCOUNTRYCODE As Integer = &H80040013
    Friend Const E_NOLOCATION As Integer = &H8004004D

    ''' <summary>
    ''' Every Locations\Location&lt;N&gt; key, in the order the registry lists them.
    ''' </summary>
    Friend Function ReadLocations() As ArrayList
        Dim list As New ArrayList
        Using locations As RegistryKey = Registry.LocalMachine.OpenSubKey(TelephonyKey & "\Locations")
            If Not locations Is Nothing Then
                For Each name As String In locations.GetSubKeyNames()
                    If name.ToLower().StartsWith("location") Then
                        Using key As RegistryKey = locations.OpenSubKey(name)
                            list.Add(New Location(key, CInt(Val(name.Substring(8)))))
                        End Using
                    End If
                Next
            End If
        End Using
        Return list
    End Function

    ''' <summary>
    ''' The location Location&lt;CurrentID&gt;; a COMException when there is none.
    ''' </summary>
    Friend Function CurrentLocation() As Location
        Using locations As RegistryKey = Registry.LocalMachine.OpenSubKey(TelephonyKey & "\Locations")
            If Not locations Is Nothing Then
                Dim id As Object = locations.GetValue("CurrentID")
                If Not id Is Nothing Then
                    Using key As RegistryKey = locations.OpenSubKey("Location" & CStr(id))
                        If Not key Is Nothing Then Return New Location(key, CInt(id))
                    End Using
                End If
            End If
        End Using
        Throw New COMException("No current dialing location", E_NOLOCATION)
    End Function

    ''' <summary>
    ''' A code is valid when an entry of the Country List carries it (an entry without CountryCode
    ''' carries its own ID). Without a Country List, any code of 1 to 3 digits is valid.
    ''' </summary>
    Friend Function IsCountryCode(ByVal code As Integer) As Boolean
        Using countries As RegistryKey = Registry.LocalMachine.OpenSubKey(TelephonyKey & "\Country List")
            If countries Is Nothing Then Return code >= 1 And code <= 999
            For Each id As String In countries.GetSubKeyNames()
                Using country As RegistryKey = countries.OpenSubKey(id)
                    If CInt(country.GetValue("CountryCode", Val(id))) = code Then Return True
                End Using
            Next
        End Using
        Return False
    End Function

End Module

''' <summary>
''' One dialing location with the rules of its country.
''' </summary>
Friend Class Location
    Implements ITLocationInfo

    ' LINETRANSLATEOPTION_FORCELD and LINETRANSLATERESULT_CANONICAL
    Private Const FORCELD As Integer = &H8
    Private Const CANONICAL As Integer = &H1

    Private m_id As Integer
    Private m_outsideAccess As String
    Private m_longDistanceAccess As String
    Private m_areaCode As String
    Private m_countryID As Integer
    Private m_countryCode As Integer
    Private m_sameAreaRule As String
    Private m_longDistanceRule As String
    Private m_internationalRule As String

    Friend Sub New(ByVal key As RegistryKey, ByVal number As Integer)
        m_id = CInt(key.GetValue("ID", number))
        m_outsideAccess = CStr(key.GetValue("OutsideAccess", ""))
        m_longDistanceAccess = CStr(key.GetValue("LongDistanceAccess", ""))
        m_areaCode = CStr(key.GetValue("AreaCode", ""))
        m_countryID = CInt(key.GetValue("Country", 0))
        ' Without a Country List entry the code is the ID and the rules are the plain ones
        m_countryCode = m_countryID
        m_sameAreaRule = "G"
        m_longDistanceRule = m_longDistanceAccess & "FG"
        m_internationalRule = "00EFG"
        Using country As RegistryKey = Registry.LocalMachine.OpenSubKey(TelephonyKey & "\Country List\" & m_countryID)
            If Not country Is Nothing Then
                m_countryCode = CInt(country.GetValue("CountryCode", m_countryCode))
                m_sameAreaRule = CStr(country.GetValue("SameAreaRule", m_sameAreaRule))
                m_longDistanceRule = CStr(country.GetValue("LongDistanceRule", m_longDistanceRule))
                m_internationalRule = CStr(country.GetValue("InternationalRule", m_internationalRule))
            End If
        End Using
    End Sub

    Public ReadOnly Property PermanentLocationID() As Integer Implements ITLocationInfo.PermanentLocationID
        Get
            Return m_id
        End Get
    End Property

    Public ReadOnly Property LocalAccessCode() As String Implements ITLocationInfo.LocalAccessCode
        Get
            Return m_outsideAccess
        End Get
    End Property

    Public ReadOnly Property LongDistanceAccessCode() As String Implements ITLocationInfo.LongDistanceAccessCode
        Get
            Return m_longDistanceAccess
        End Get
    End Property

    Public ReadOnly Property CountryCode() As Integer Implements ITLocationInfo.CountryCode
        Get
            Return m_countryCode
        End Get
    End Property

    Public ReadOnly Property CityCode() As String Implements ITLocationInfo.CityCode
        Get
            Return m_areaCode
        End Get
    End Property

    Public ReadOnly Property CountryID() As Integer Implements ITLocationInfo.CountryID
        Get
            Return m_countryID
        End Get
    End Property

    ''' <summary>
    ''' "+CC (AREA) NUMBER" (spaces free, AREA optional) becomes OutsideAccess followed by the
    ''' international rule (other country), the same-area rule (same country and area, unless
    ''' FORCELD) or the long-distance rule, with E = CC, F = AREA, G = NUMBER. Input not led by
    ''' "+" comes back unchanged with results 0.
    ''' </summary>
    Friend Function Translate(ByVal address As String, ByVal options As Integer, ByRef results As Integer) As String
        results = 0
        If Not address.TrimStart().StartsWith("+") Then Return address
        Dim m As Match = Regex.Match(address, "^\s*\+\s*(\d{1,3})(?!\d)\s*(?:\(\s*(\d*)\s*\))?(.*)$")
        If Not m.Success OrElse Not IsCountryCode(CInt(m.Groups(1).Value)) Then
            Throw New COMException("Invalid country code", E_INVALCOUNTRYCODE)
        End If

        Dim code As Integer = CInt(m.Groups(1).Value)
        Dim area As String = m.Groups(2).Value
        Dim rule As String
        If code <> m_countryCode Then
            rule = m_internationalRule
        ElseIf area = m_areaCode AndAlso (options And FORCELD) = 0 Then
            rule = m_sameAreaRule
        Else
            rule = m_longDistanceRule
        End If
        results = CANONICAL
        Return m_outsideAccess & rule.Replace("E", code.ToString).Replace("F", area).Replace("G", Regex.Replace(m.Groups(3).Value, "\s", ""))
    End Function

End Class

' Replacement for the legacy COM telephony helper the client falls back on when TAPI fails: the
' dialing settings of the current location, country-code checks and the translation of canonical
' numbers, all by the dialing rules of the TAPI 3 stand-in. Members the client calls only.
Imports TAPI3Lib

Public Interface ExtensionItem
    ReadOnly Property TelephonyOutsideAccess() As String
    ReadOnly Property TelephonyCountryCode() As String
    ReadOnly Property TelephonylongDistanceAccess() As String
    ReadOnly Property TelephonyAreaCode() As String
    Sub SetCountryCode(ByVal countryCode As Integer)
    Function IsCountryCode() As Boolean
    Sub TranslateCanonicalNumber(ByVal canonicalIn As String, ByRef dialable As String, ByRef canonical As String, ByVal options As Integer)
    ReadOnly Property DialableString() As String
End Interface

Public Class ExtensionItemClass
    Implements ExtensionItem

    Private m_countryCode As Integer
    Private m_dialable As String

    ' The settings are those of the current location; without one they throw a COMException
    Public ReadOnly Property TelephonyOutsideAccess() As String Implements ExtensionItem.TelephonyOutsideAccess
        Get
            Return DialingRules.CurrentLocation().LocalAccessCode
        End Get
    End Property

    Public ReadOnly Property TelephonyCountryCode() As String Implements ExtensionItem.TelephonyCountryCode
        Get
            Return DialingRules.CurrentLocation().CountryCode.ToString
        End Get
    End Property

    Public ReadOnly Property TelephonylongDistanceAccess() As String Implements ExtensionItem.TelephonylongDistanceAccess
        Get
            Return DialingRules.CurrentLocation().LongDistanceAccessCode
        End Get
    End Property

    Public ReadOnly Property TelephonyAreaCode() As String Implements ExtensionItem.TelephonyAreaCode
        Get
            Return DialingRules.CurrentLocation().CityCode
        End Get
    End Property

    ' The code IsCountryCode checks
    Public Sub SetCountryCode(ByVal countryCode As Integer) Implements ExtensionItem.SetCountryCode
        m_countryCode = countryCode
    End Sub

    Public Function IsCountryCode() As Boolean Implements ExtensionItem.IsCountryCode
        Return DialingRules.IsCountryCode(m_countryCode)
    End Function

    ' Same translation as the TAPI address; the canonical number is given back as it came
    Public Sub TranslateCanonicalNumber(ByVal canonicalIn As String, ByRef dialable As String, ByRef canonical As String, ByVal options As Integer) Implements ExtensionItem.TranslateCanonicalNumber
        Dim results As Integer
        m_dialable = DialingRules.CurrentLocation().Translate(canonicalIn, options, results)
        dialable = m_dialable
        canonical = canonicalIn
    End Sub

    ' The dialable string of the last translation
    Public ReadOnly Property DialableString() As String Implements ExtensionItem.DialableString
        Get
            Return m_dialable
        End Get
    End Property

End Class

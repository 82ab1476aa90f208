' Resolves dialing settings for the machine's current telephony location and exposes them as
' shared read-only properties, all backed by one process-wide TAPI object. GetTapiInstance creates
' that object lazily under a mutex, and the private constructor stores it in the shared m_tapi,
' which stays Nothing if initialization fails. Each property calls findTelephonySettings, which
' fills every cached value at once. The values come from the matching TAPI location, or from an
' ExtensionItemClass object when TAPI address access fails, with fixed defaults on registry or COM
' failure. IsCountryCode checks a country code by translating a sample number, with the same
' fallback.
Imports aocutils
Imports AocCommon
Imports tapi3lib
Imports acttllib
Imports System.Runtime.InteropServices
Friend Class TapiSingleton

    ' singleton implementation

    Private Sub New()
        ' Initialization writes the shared m_tapi, not an instance field, so every shared member
        ' sees the result. On a COMException the error is logged and m_tapi is left Nothing, and
        ' callers of GetTapiInstance then receive Nothing.
        m_tapi = New TapiClass
        Try
            m_tapi.Initialize()
        Catch e As COMException
            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "TAPI Initialize Error: " + e.Message)
            m_tapi = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shuts TAPI down when the singleton is collected. m_tapi is cleared afterwards even if
    ''' Shutdown threw, so the If guard prevents a second shutdown.
    ''' </summary>
    Protected Overrides Sub Finalize()
        If Not m_tapi Is Nothing Then
            Try
                m_tapi.Shutdown()
            Catch e As COMException
                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "TAPI Shutdown Error: " + e.Message)
            Catch e As NullReferenceException
                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "TAPI Shutdown Error: " + e.Message)
            End Try
            m_tapi = Nothing
        End If
    End Sub

    ''' <summary>
    ''' m_instance only records that construction has happened; the TAPI object itself lives in
    ''' m_tapi. The unnamed mutex serializes first creation within this process.
    ''' </summary>
    Private Shared m_instance As TapiSingleton
    Private Shared m_mutex As New Threading.Mutex
    Private Shared m_tapi As tapi3lib.TAPI
    ' other variables
    Private Shared m_oAddressTranslate As tapi3lib.ITAddressTranslation
    ''' <summary>
    ''' These are cached on first use by findTelephonySettings and IsCountryCode, together with
    ''' m_oAddressTranslate, so TAPI is asked for them only once. After the search loop exits on a
    ''' match, m_oLocation holds the matched location.
    ''' </summary>
    Private Shared m_oLocations As tapi3lib.ITCollection
    Private Shared m_oLocation As tapi3lib.ITLocationInfo
    Private Shared m_oTranslationInfo As TAPI3Lib.ITAddressTranslationInfo

    Public Shared Function GetTapiInstance() As tapi3lib.TAPI
        ' The lock covers only the check and creation. m_tapi is read after release and is Nothing
        ' if initialization failed.
        m_mutex.WaitOne()
        Try
            If m_instance Is Nothing Then
                m_instance = New TapiSingleton()
            End If
        Finally
            m_mutex.ReleaseMutex()
        End Try
        Return m_tapi
    End Function

    ' Telephony Settings 
    Private Shared m_TelephonyOutsideAccess As String
    ''' <summary>
    ''' These cached settings are filled together by findTelephonySettings, and mvarOutsideAccess
    ''' doubles as the loaded flag. While it is Nothing, every property access repeats the whole
    ''' lookup, which is what happens when no TAPI location matches the current ID.
    ''' </summary>
    Private Shared mvarInterAreaPrefix As String
    Private Shared mvarOutsideAccess As String
    Private Shared mvarAreaCode As String
    Private Shared mvarCountryCode As String
    Private Shared mvarLongDistanceAccess As String
    ''' <summary>
    ''' Set while IsCountryCode retries itself after showing the translate dialog, so that retry
    ''' happens at most once.
    ''' </summary>
    Private Shared bIsCountryCode_recurse As Boolean

    Public Shared Sub findTelephonySettings()
        Const LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING = Category.Memory
        Dim oExtensionItem As acttllib.ExtensionItem

        If (mvarOutsideAccess Is Nothing) Then
            Dim regSettings As New aocutils.CRegSettings
            Dim currentId As Long
            Dim bUseExtensionItem As Boolean = False

            regSettings.Company = "Microsoft"
            ' Reads the ID of the current dialing location. A negative value is treated as no
            ' current location, and the defaults in the final Else are used.
            currentId = regSettings.GetDwordRegistryValue( _
                aocutils.CRegSettings.CST_HKEY.HKEY_LOCAL_MACHINE, _
                "Software\Microsoft\Windows\CurrentVersion\Telephony\Locations", _
                "CurrentID", "")
            If currentId >= 0 Then
                Dim reLookLikeANumber As System.Text.RegularExpressions.Regex
                Dim ncountrycode As Integer
                Dim longDistanceRule As String

                ' GetTapiInstance may leave m_tapi Nothing. The Addresses call below then throws,
                ' and the inner handler turns that into the ExtensionItemClass fallback.
                If m_tapi Is Nothing Then
                    GetTapiInstance()
                End If

                Try
                    'Look for the current ITLocationInfo item for the current ID
                    Try
                        If m_oAddressTranslate Is Nothing Then
                            ' TAPI collections are indexed from 1, so this takes the first address
                            ' through its ITAddressTranslation interface. Any failure here or on
                            ' Locations switches to the fallback source instead of reaching the
                            ' outer COMException handler.
                            m_oAddressTranslate = m_tapi.Addresses(1)
                        End If
                        If m_oLocations Is Nothing Then
                            m_oLocations = m_oAddressTranslate.Locations
                        End If
                    Catch e As Exception
                        Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "findTelephonySettings() - TAPI Error")
                        bUseExtensionItem = True
                    End Try

                    If bUseExtensionItem Then
                        oExtensionItem = New ExtensionItemClass()
                        If Not oExtensionItem Is Nothing Then
                            ' The fallback object supplies the same four settings directly. In
                            ' this branch its country code, converted with CInt below, is also the
                            ' registry key for the long distance rule.
                            mvarOutsideAccess = oExtensionItem.TelephonyOutsideAccess
                            m_TelephonyOutsideAccess = mvarOutsideAccess
                            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() OutsideAccess: " & mvarOutsideAccess)
                            mvarCountryCode = oExtensionItem.TelephonyCountryCode
                            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() CountryCode: " & mvarCountryCode)
                            mvarLongDistanceAccess = oExtensionItem.TelephonylongDistanceAccess
                            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() LongDistanceAccess: " & mvarLongDistanceAccess)
                            mvarAreaCode = oExtensionItem.TelephonyAreaCode
                            Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() AreaCode: " & mvarAreaCode)
                        End If
                    Else
                        If Not m_oLocations Is Nothing Then
                            Dim oItem As Object
                            ' Compares each location's PermanentLocationID with the registry
                            ' CurrentID and copies that location's access codes, country code and
                            ' city code as strings, stopping at the first match.
                            For Each oItem In m_oLocations
                                m_oLocation = oItem
                                If m_oLocation.PermanentLocationID = currentId Then
                                    mvarOutsideAccess = m_oLocation.LocalAccessCode.ToString
                                    m_TelephonyOutsideAccess = mvarOutsideAccess
                                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() OutsideAccess: " & mvarOutsideAccess)
                                    mvarCountryCode = m_oLocation.CountryCode.ToString
                                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() CountryCode: " & mvarCountryCode)
                                    mvarLongDistanceAccess = m_oLocation.LongDistanceAccessCode.ToString
                                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() LongDistanceAccess: " & mvarLongDistanceAccess)
                                    mvarAreaCode = m_oLocation.CityCode.ToString
                                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() AreaCode: " & mvarAreaCode)
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' Matches every non-digit character, so Replace keeps only the digits of the
                    ' rule. For example, a rule of "1FG" becomes "1", and the default "0" stays
                    ' "0".
                    reLookLikeANumber = New System.Text.RegularExpressions.Regex("([^0-9])", _
                        Text.RegularExpressions.RegexOptions.Compiled)
                    If Not bUseExtensionItem Then
                        ' After Exit For, m_oLocation is the matched location. Without a match,
                        ' mvarOutsideAccess is still Nothing and no country is taken, so the rule
                        ' read below is the default.
                        If Not mvarOutsideAccess Is Nothing Then ncountrycode = m_oLocation.CountryID
                    Else
                        ncountrycode = CInt(mvarCountryCode)
                        oExtensionItem = Nothing
                    End If

                    ' Reads LongDistanceRule under the subkey named by the country number,
                    ' defaulting to "0". ncountrycode stays 0 when no TAPI location matched.
                    longDistanceRule = regSettings.GetSettingFromHKey( _
                                        aocutils.CRegSettings.CST_HKEY.HKEY_LOCAL_MACHINE, _
                                        "Windows\CurrentVersion\Telephony\Country List", _
                                        CStr(ncountrycode), _
                                        "LongDistanceRule", "0")
                    mvarInterAreaPrefix = reLookLikeANumber.Replace(longDistanceRule, "")
                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Informational, LANRALIN_TAPI_ADDRESS_SPECIFIC_LOGGING, "findTelephonySettings() InterAreaPrefix: " & mvarInterAreaPrefix)
                Catch e As COMException
                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "findTelephonySettings() TAPI Error: " + e.Message)
                    ' On a COM failure all settings get fixed defaults. Because mvarOutsideAccess
                    ' is no longer Nothing, the lookup is not retried on later access.
                    mvarOutsideAccess = "0"
                    m_TelephonyOutsideAccess = mvarOutsideAccess
                    mvarCountryCode = "33"
                    mvarLongDistanceAccess = "0"
                    mvarAreaCode = ""
                    mvarInterAreaPrefix = "0"
                End Try
            Else
                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "findTelephonySettings() TAPI error: no current location")
                ' Uses the same defaults as the COM failure path, and they are cached the same
                ' way.
                mvarOutsideAccess = "0"
                m_TelephonyOutsideAccess = mvarOutsideAccess
                mvarCountryCode = "33"
                mvarLongDistanceAccess = "0"
                mvarAreaCode = ""
                mvarInterAreaPrefix = "0"
            End If
        End If
    End Sub

    Public Shared ReadOnly Property TelephonyOutsideAccess() As String
        Get
            ' Each getter runs the lookup first, so the first read of any property loads all
            ' settings. m_TelephonyOutsideAccess is assigned alongside mvarOutsideAccess on every
            ' path, so both hold the same value.
            findTelephonySettings()
            Return m_TelephonyOutsideAccess
        End Get
    End Property


    Public Shared ReadOnly Property CountryCode() As String
        Get
            findTelephonySettings()
            Return mvarCountryCode
        End Get
    End Property

    Public Shared ReadOnly Property AreaCode() As String
        Get
            findTelephonySettings()
            Return mvarAreaCode
        End Get
    End Property

    Public Shared ReadOnly Property OutsideAccess() As String
        Get
            findTelephonySettings()
            Return mvarOutsideAccess
        End Get
    End Property

    Public Shared ReadOnly Property LongDistanceAccess() As String
        Get
            findTelephonySettings()
            Return mvarLongDistanceAccess
        End Get
    End Property

    Public Shared ReadOnly Property InterAreaPrefix() As String
        Get
            findTelephonySettings()
            Return mvarInterAreaPrefix
        End Get
    End Property

    Public Shared ReadOnly Property GetCountryCode() As Integer
        Get
            findTelephonySettings()
            ' Val parses leading digits, so "33" gives 33, and an empty or non-numeric code gives
            ' 0.
            Return Val(mvarCountryCode)
        End Get
    End Property

    ''' <summary>
    ''' Returns True when TAPI can translate a canonical number built from the code, and the
    ''' translation result itself is discarded. For example, 44 gives "+44 (0) 0". When that
    ''' translation throws, the answer comes from ExtensionItemClass instead.
    ''' </summary>
    Public Shared Function IsCountryCode(ByVal _CountryCode As Integer) As Boolean
        Dim oExtensionItem As acttllib.ExtensionItem
        Dim oTranslationInfo As tapi3lib.ITAddressTranslationInfo
        IsCountryCode = False ' Assume no country code detected
        Dim bUseExtensionItem As Boolean = False
        If m_tapi Is Nothing Then
            GetTapiInstance()
        End If

        Try
            ' This inner handler catches every exception, COMException included. The outer handler
            ' below therefore only sees COM errors raised by the fallback object.
            Try
                If m_oAddressTranslate Is Nothing Then
                    m_oAddressTranslate = m_tapi.Addresses(1)
                End If
                oTranslationInfo = m_oAddressTranslate.TranslateAddress("+" & _CountryCode & " (0) 0", 0, 0)
                IsCountryCode = True
            Catch e As Exception
                Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "IsCountryCode - TAPI Error")
                bUseExtensionItem = True
            End Try

            If bUseExtensionItem Then
                oExtensionItem = New ExtensionItemClass()
                If Not oExtensionItem Is Nothing Then
                    oExtensionItem.SetCountryCode(_CountryCode)
                    IsCountryCode = oExtensionItem.IsCountryCode()
                End If
            End If
        Catch e As COMException
            ' Need to Error by an error due to the fact the Country Code does not exist !!!
            Select Case e.ErrorCode
                ' These two error codes make the result False; assigning 0 converts to False.
                Case &H8004000C
                    IsCountryCode = 0
                Case &H80040013
                    IsCountryCode = 0
                ' For this code the translate dialog is shown and the check runs once more. The
                ' shared flag stops a further nested retry, and if the flag is already set, the
                ' result stays False.
                Case &H8004004D
                    m_oAddressTranslate.TranslateDialog(0, Nothing)
                    If Not bIsCountryCode_recurse Then
                        bIsCountryCode_recurse = True
                        IsCountryCode = TapiSingleton.IsCountryCode(_CountryCode)
                        bIsCountryCode_recurse = False
                    End If
                ' Other COM errors are only logged. The function returns False, since True is set
                ' only on the successful TAPI path, which never reaches this handler.
                Case Else
                    Log_const.MyGLog.Add(Assembly.ValtaZa, Severity.Error, Category.Remote, "IsCountryCode TAPI Error: " + e.Message)
            End Select
        End Try
    End Function
End Class

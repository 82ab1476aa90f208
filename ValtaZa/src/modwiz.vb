' Wraps the Windows registry for the rest of the program. Each routine gets the hive as an integer
' and maps it to a .NET root key through convertWIN322NETRegistryKey. It then lists, creates,
' writes or deletes keys below that root and closes what it opened. The routines share no state.
' Each one that opens keys catches its own exceptions, so callers learn of a failure only from a
' False result or from nothing at all. The constants hold the key paths, value names and numeric
' codes used with these routines.
Option Strict Off
Option Explicit On 

Imports Microsoft.Win32
Imports System.Runtime.InteropServices

Friend Module modwiz
	
	''' <summary>
	''' Same text as KEY_4902, so both name one subkey fragment.
	''' </summary>
	Public Const POPUPCONFIG_SUBKEY As String = "4902"
	
	Private Const delete As Integer = &H10000
	Private Const READ_CONTROL As Integer = &H20000
	Private Const REG_OPTION_NON_VOLATILE As Short = 0
	Private Const ERROR_NO_MORE_ITEMS As Short = 259
	Private Const ERROR_SUCCESS As Short = 0
	Private Const SYNCHRONIZE As Integer = &H100000
	Private Const STANDARD_RIGHTS_READ As Integer = &H20000
	
	Private Const KEY_QUERY_VALUE As Short = &H1s
	Private Const KEY_ENUMERATE_SUB_KEYS As Short = &H8s
	Private Const KEY_NOTIFY As Short = &H10s
    Private Const KEY_ALL_ACCESS  As short = &H3Fs
	
	
	Private Const STANDARD_RIGHTS_ALL As Integer = &H1F0000
	Private Const KEY_READ As Integer = &H20019
	
	Private Const STANDARD_RIGHTS_WRITE As Integer = &H20000
	Private Const KEY_SET_VALUE As Short = &H2s
	Private Const KEY_CREATE_SUB_KEY As Short = &H4s
	Private Const KEY_WRITE As Integer = &H20006
	
	''' <summary>
	''' Paths that begin with Software are relative to a hive root. The shorter strings here and
	''' below are fragments without that prefix.
	''' </summary>
	Public Const TELEPHONY_LOCATIONS_KEY As String = "CurrentVersion\Telephony\Locations"
	Public Const CURRENTID_KEY As String = "CurrentID"
	Public Const TSP_PROVIDER_KEY As String = "Software\Lormevan\TSpi_CSTA\Provider"
	Public Const TSP_PREFERREDEDNsKEY As String = "Software\Lormevan\TSpi_CSTA\PreferredEDNs"
	Public Const PHONEMODE_KEY As String = "Software\Lormevan\4902\AOCPhone\Settings"
	Public Const TEAM_PHONEMODE_KEY As String = "Software\Lormevan\4902\Profil\Team"
	Public Const PROFIL_KEYS As String = "Software\Lormevan\4902\Install"
	Public Const LDAP_KEY As String = "Software\Lormevan\4902\popup\ldap"
	Public Const POPUP_KEY As String = "Software\Lormevan\4902\popup"
	Public Const ValtaZa_KEY As String = "4902\ValtaZa"
	Public Const TSPCSTA_KEY As String = "TSpi_CSTA"
	Public Const KEY_4902 As String = "4902"
	Public Const AOCWIZ_KEZ As String = "4902\AOCWiz"
	Public Const PREFERREDEDNs_KEY As String = "TSpi_CSTA\PreferredEDNs"
	
	Public Const PHONECONFIG_SUBKEY As String = "4902\AOCPhone"
	
	Public Const UASIG_KEY As String = "Lormevan UASig"
	Public Const UASIG_GLOBAL_SUBKEY As String = "Global"
	Public Const UASIG_MACADDR As String = "MAC Address"
	
	Public Const INSTALL_KEY As String = "Install"
	Public Const PROVIDER_KEY As String = "Provider"
	Public Const SETTINGS_KEY As String = "Settings"
	Public Const ValtaZa_PREF_KEY As String = "Preference"
	Public Const CONFIG_PIMSERVERSETTINGS_KEY As String = "4902\PIMserver"
	Public Const CONFIG_PIMSERVER_SECTION As String = "Settings"
	Public Const CONFIG_PIMSERVERNAME_KEY As String = "PIMserverName"
	Public Const CONFIG_USECENTRALLOG_KEY As String = "UseCentrallog"
	
	Public Const LDAP_SERVER_KEY As String = "server"
	Public Const LDAP_BASE_KEY As String = "base"
	Public Const LDAP_PORT_KEY As String = "port"
	Public Const LDAP_LOGIN_KEY As String = "user"
	Public Const LDAP_PASSWORD_KEY As String = "passwd"
	Public Const LDAP_SHOW_PATH_KEY As String = "ShowCommandPath"
	Public Const LDAP_SHOW_APPLICATION_KEY As String = "ShowCommandApplication"
	Public Const POPUP_ADVDIALBYNAME_KEY As String = "advDialbyName"
	Public Const IP_MODE_KEY As String = "IPKey"
	Public Const ISWIZCONFIGURED As String = "IsWizConfigured"
	Public Const EXTHANDSET As String = "ExtHandsetvisible"
	Public Const CALLCONTROL As String = "CCC"
	Public Const COMPANY_NAME As String = "company"
    Public Const ValtaZa_PREF_LINE As String = "Preferred Line"
    Public Const ValtaZa_PREF_PROVIDER_ID As String = "Permanent ProviderID"

    
	''' <summary>
	''' IPLANADD_SAVE and IPLAN_IPADDRESS hold the same value name, so both refer to one registry
	''' value. Changing only one of them would split them.
	''' </summary>
	Public Const IPLANADD_SAVE As String = "IpAddress"
	Public Const CSTAIPADD_SAVE As String = "SwitchName"
	Public Const IPLAN_IPADDRESS As String = "IpAddress"
	Public Const IP_EDN As String = "EdnIP"
	Public Const PHISICAL_EDN As String = "EdnSet"
	Public Const AUTODEC_IPLAN As String = "IPLANAutodetect"
	Public Const PHONE_MODE As String = "PhoneMode"
	Public Const USE_FOR_DEVSPECIFIC As String = "DevSpecUse"
	
	Public Const CCC_TAPI21 As String = "ThirdRSPI"
	Public Const CCC_DIRECT_SPI_CONNECT As String = "ThirdCSTALAN"

    Public Const ERROR_PBX_NOT_RESPOND As Short = 157
    Public Const ERROR_IPLAN_MULTICAST_NOT_FOUND As Short = 144
    Public Const ERROR_IPLAN_NOT_FOUND As Short = 145
    Public Const ERROR_CONNECTION_FAILED As Short = 146
    Public Const ERROR_INTERNAL_FAILED As Short = 147
    Public Const ERROR_TSCIP_ALREADY_INITIALIZED As Short = 148

    Public Const ERROR_NO_LICENSE As Short = 149
    Public Const ERR_NET_DOWN As Short = 17
    Public Const ERR_MEDIA_NO_DRIVER As Short = 6
    Public Const ERR_MEDIA_NO_MEM As Short = 7
    Public Const ERR_MEDIA_HALF_DUPLEX_DRIVER As Short = 11

	Private Structure FILETIME
		Dim intLow As Integer
		Dim intHigh As Integer
	End Structure
	
	
	Public Const WM_USER As Integer = &H400
	''' <summary>
	''' WM_USER + 80 gives &amp;H450 (1104), a window message number in the range Windows leaves for
	''' private messages.
	''' </summary>
	Public Const WM_ANOTHERINSTANCE As Decimal = WM_USER + 80
	
	''' <summary>
	''' Appends to col the names of the direct subkeys of SubKey, always leaving out "RTYUE". When
	''' strIPEDN is not blank, names equal to strIPEDN or strEDNEx are left out too. col is not
	''' cleared first, so a second call adds the names again. Failures give False.
	''' </summary>
	Public Function GetSubKeys(ByRef hKey As Integer, ByRef SubKey As String, ByRef col As Collection, ByRef strIPEDN As String, Optional ByRef strEDNEx As String = "") As Boolean
		Dim boolInCol As Boolean
		
		Dim key As RegistryKey
        Dim clef As RegistryKey = Nothing
        ' An unmapped hive leaves clef Nothing. OpenSubKey below then throws inside the Try and
        ' the result stays False.
        convertWIN322NETRegistryKey(hKey, clef)
        key = Nothing

        Dim subKeyNames As [String]()
        Dim subKeyName As [String]

		
		' A blank or all-space strIPEDN turns the exclusion filter off, so strEDNEx is ignored as
		' well.
		If Len(Trim(strIPEDN)) > 0 Then
			boolInCol = True
		Else
			boolInCol = False
		End If
		
		GetSubKeys = False
		
		Try
            key = clef.OpenSubKey(SubKey, False)

            If Not key Is Nothing Then

                subKeyNames = key.GetSubKeyNames()


                For Each subKeyName In subKeyNames
                    If boolInCol Then
                        If Not subKeyName.Equals("RTYUE") Then
                            If subKeyName <> strIPEDN And subKeyName <> strEDNEx Then 'second filter need to keep test into confonom dialog...
                                col.Add((subKeyName)) 'si ca marche pas c'est ok on veut plus ce filtre la...
                            End If
                        End If
                    Else
                        If Not subKeyName.Equals("RTYUE") Then
                            col.Add((subKeyName))
                        End If
                    End If
                Next

                ' Length counts subkeys before filtering. For example, subkeys "RTYUE" and "100"
                ' with strIPEDN "100" add nothing to col, yet the result is True.
                If subKeyNames.Length = 0 Then
                    GetSubKeys = False
                Else
                    GetSubKeys = True
                End If

                key.Close()
            End If


		Catch e As Exception

            ' Reached when the failure happens after the key opened, for example in
            ' GetSubKeyNames.
            If Not key Is Nothing Then
                key.Close()
            End If

        End Try
		
	End Function
	
	''' <summary>
	''' Same listing as GetSubKeys with a single filter: a name equal to a non-blank strIPEDN is
	''' skipped, and "RTYUE" is kept. True means the key had any subkey before filtering. A missing
	''' key or an error gives False.
	''' </summary>
	Public Function GetFullSubKeys(ByRef hKey As Integer, ByRef SubKey As String, ByRef col As Collection, ByRef strIPEDN As String) As Boolean
		Dim boolInCol As Boolean
		

		Dim key As RegistryKey
        Dim clef As RegistryKey = Nothing
        convertWIN322NETRegistryKey(hKey, clef)
        key = Nothing

        Dim subKeyNames As [String]()
        Dim subKeyName As [String]
		
		If Len(Trim(strIPEDN)) > 0 Then
			boolInCol = True
		Else
			boolInCol = False
		End If
		
		GetFullSubKeys = False
		
		Try
            key = clef.OpenSubKey(SubKey, False)

            If Not key Is Nothing Then

                subKeyNames = key.GetSubKeyNames()



                For Each subKeyName In subKeyNames
                    If boolInCol Then
                        If subKeyName <> strIPEDN Then
                            col.Add((subKeyName))
                        End If
                    Else
                        col.Add((subKeyName))
                    End If
                Next

                If subKeyNames.Length = 0 Then
                    GetFullSubKeys = False
                Else
                    GetFullSubKeys = True
                End If

                key.Close()
            End If


        Catch e As Exception
            If Not key Is Nothing Then
                key.Close()
            End If
		End Try
		
	End Function
	
	''' <summary>
	''' Deletes each subkey of sSubKeyRef named in col, reopening the parent writable for every
	''' item. DeleteSubKey throws for a name that is missing or has children. That exception is
	''' caught and the loop goes on, so one bad name does not stop the rest, and nothing reports
	''' which names failed.
	''' </summary>
	Public Sub RegDeleteAllOldKey(ByRef lPredefinedKey As Integer, ByRef sSubKeyRef As String, ByRef col As Collection)
		Dim i As Short
		
		Dim pKey, key As RegistryKey
		pKey = Nothing
		key = Nothing
        convertWIN322NETRegistryKey(lPredefinedKey, pKey)
		
		Dim subKeyName As String
		' Collection indexes start at 1, so an empty collection runs no iterations.
		For i = 1 To col.Count
			subKeyName = col.Item(i)
			Try
                key = pKey.OpenSubKey(sSubKeyRef, True)
                If Not key Is Nothing Then
                    key.DeleteSubKey(subKeyName)
                    key.Close()
                End If

			Catch e As Exception

                If Not key Is Nothing Then
                    key.Close()
                End If

            End Try

		Next i
		
	End Sub
	
	''' <summary>
	''' Removes the subkey named ValueTodelete under sSubKeyRef with DeleteSubKey; it removes a key,
	''' not a value, so it fails for a subkey that has children. True only when the parent opened
	''' and the delete did not throw. A missing parent gives False without an exception.
	''' </summary>
	Public Function RegDeleteOldValue(ByRef lPredefinedKey As Integer, ByRef sSubKeyRef As String, ByVal ValueTodelete As String) As Boolean
		Dim lResult As Boolean
		
		Dim pKey, key As RegistryKey
        lResult = False
        convertWIN322NETRegistryKey(lPredefinedKey, pKey)
		key = Nothing
		
		Try
            key = pKey.OpenSubKey(sSubKeyRef, True)

            If Not key Is Nothing Then

                key.DeleteSubKey(ValueTodelete)
                lResult = True
                key.Close()

            End If
		Catch e As Exception
			lResult = False

            If Not key Is Nothing Then
                key.Close()
            End If

		End Try

		
		RegDeleteOldValue = lResult
	End Function

	''' <summary>
	''' Removes StrednTodelete under sSubKeyRef with all its descendants through DeleteSubKeyTree.
	''' True only when the parent opened writable and the delete succeeded. A missing target throws
	''' inside the Try and gives False.
	''' </summary>
	Public Function RegDeleteOldKey(ByRef lPredefinedKey As Integer, ByRef sSubKeyRef As String, ByRef StrednTodelete As String) As Boolean
		Dim lResult As Boolean
		
        Dim pKey, key As RegistryKey
        lResult = False
        convertWIN322NETRegistryKey(lPredefinedKey, pKey)
		key = Nothing
		
		Try
            key = pKey.OpenSubKey(sSubKeyRef, True)

            If Not key Is Nothing Then

                key.DeleteSubKeyTree(StrednTodelete)
                lResult = True
                key.Close()
            End If
		Catch e As Exception
			lResult = False

            If Not key Is Nothing Then
                key.Close()
            End If

		End Try

		RegDeleteOldKey = lResult
	End Function
	
	''' <summary>
	''' The result is True when sSubKeyRef opens and, if sSubKey is given, that value exists
	''' under it.
	''' </summary>
	Public Function IsKeyExist(ByRef lPredefinedKey As Integer, ByRef sSubKeyRef As String, Optional ByRef sSubKey As String = "") As Boolean
		Dim lResult As Boolean
		
		Dim k, pKey As RegistryKey
        pKey = Nothing
        lResult = False
		
        convertWIN322NETRegistryKey(lPredefinedKey, pKey)
		k = Nothing
		
		Try
            ' A missing key returns Nothing rather than throwing, so the result stays False.
            k = pKey.OpenSubKey(sSubKeyRef, False)

            If Not k Is Nothing Then
                lResult = True
            End If

            ' VB's And does not short-circuit, but both sides are plain checks, so evaluating the
            ' second with k Nothing does no harm.
            If Len(sSubKey) <> 0 And Not k Is Nothing Then

                Dim v As String
                ' GetValue returns Nothing for an absent value. Any exception from here on leaves
                ' the True already set.
                v = k.GetValue(sSubKey)
                If v Is Nothing Then
                    lResult = False
                End If

            End If
            ' With k Nothing this throws, and the empty Catch keeps the False already set.
            k.Close()
		Catch e As Exception
		End Try

		
		IsKeyExist = lResult
		
	End Function
	
	''' <summary>
	''' Maps the CST_HKEY hive constant to the matching .NET root key in rKey; an unlisted value
	''' gives Nothing. The result is True in every case, so only rKey tells a match from no match.
	''' The public routines pass an Integer here, which Option Strict Off converts to the enum.
	''' </summary>
	Private Function convertWIN322NETRegistryKey(ByVal HKey As aocutils.CRegSettings.CST_HKEY, ByRef rKey As RegistryKey) As Boolean
		
        Dim regKey As RegistryKey = Nothing


        Select Case HKey
            Case aocutils.CRegSettings.CST_HKEY.HKEY_CLASSES_ROOT
                regKey = Microsoft.Win32.Registry.ClassesRoot
            Case aocutils.CRegSettings.CST_HKEY.HKEY_CURRENT_USER
                regKey = Microsoft.Win32.Registry.CurrentUser
            Case aocutils.CRegSettings.CST_HKEY.HKEY_LOCAL_MACHINE
                regKey = Microsoft.Win32.Registry.LocalMachine
            Case aocutils.CRegSettings.CST_HKEY.HKEY_USERS

                regKey = Microsoft.Win32.Registry.Users
            Case aocutils.CRegSettings.CST_HKEY.HKEY_PERFORMANCE_DATA

                regKey = Microsoft.Win32.Registry.PerformanceData
            Case aocutils.CRegSettings.CST_HKEY.HKEY_CURRENT_CONFIG

                regKey = Microsoft.Win32.Registry.CurrentConfig
            Case aocutils.CRegSettings.CST_HKEY.HKEY_DYN_DATA

                regKey = Microsoft.Win32.Registry.DynData
            Case Else
                regKey = Nothing
        End Select

		rKey = regKey
		
		Return True
	End Function
	
	''' <summary>
	''' CreateSubKey opens sNewKeyName writable, creating it and any missing parents. strValue is
	''' then stored as a string under strValueName, replacing any earlier value. Errors such as
	''' denied access are swallowed, so a failed write gives no signal.
	''' </summary>
	Public Sub SetRegValue(ByRef lPredefinedKey As Integer, ByRef sNewKeyName As String, ByVal strValueName As String, ByVal strValue As String)
		Dim k As RegistryKey
        Dim pKey As RegistryKey = Nothing

        k = Nothing

        convertWIN322NETRegistryKey(lPredefinedKey, pKey)
        
		Try
			k = pKey.CreateSubKey(sNewKeyName)
			If Not k Is Nothing Then
				k.SetValue(strValueName, strValue)
				k.Close()
			End If
			
		Catch e As Exception
            If Not k Is Nothing Then
                k.Close()
            End If
		End Try
	End Sub
	
	''' <summary>
	''' Makes sure sNewKeyName exists under the hive, creating missing parents; an existing key is
	''' left unchanged.
	''' </summary>
	Public Sub CreateNewKey(ByRef lPredefinedKey As Integer, ByRef sNewKeyName As String)
		Dim k As RegistryKey

        Dim pKey As RegistryKey = Nothing
        k = Nothing
        convertWIN322NETRegistryKey(lPredefinedKey, pKey)

		Try
			k = pKey.CreateSubKey(sNewKeyName)
			k.Close()
		Catch e As Exception
            If Not pKey Is Nothing Then
                pKey.Close()
            End If
		End Try
	End Sub
	
	Public Function ReformatIPAddress(ByVal sData As String) As String
        ' Reformating with noms WIN32 IP address in dialog box. It contains 0 in groups of 3.
		Dim sResult As String
		Dim t As String
        Dim isNum As Decimal
		
		sResult = String.Empty
		' CType turns the one-character string into a one-element Char array, so the split is on
		' dots only.
		For Each t In sData.Split(CType(".", Char()))
			
            Try
                ' The conversion only tests the group; a FormatException sends it unchanged to the
                ' Catch.
                isNum = Convert.ToDecimal(t)
                t = t.TrimStart(CType("0", Char()))
                If t.Length = 0 Then t = "0"
                sResult = sResult & t & "."
            Catch
                sResult = sResult & t & "."
            End Try
		Next 
		
		' Each group was appended with a dot. TrimEnd drops the last dot and those left by
		' trailing empty groups, so "1.2.3." gives "1.2.3".
		ReformatIPAddress = sResult.TrimEnd(CType(".", Char()))
	End Function
	
End Module

' Reads, writes and deletes string and numeric settings in the Windows registry, under a path
' built from a root hive, a top key, a company name and an application name. The instance holds
' that root and path as state. Initialize and the property setters rebuild the cached path through
' SubKeyNew, and the section-based reads, writes and deletes add an optional section to it through
' SubKey. The *FromHKey methods and DeleteKey first overwrite the root and application name on the
' instance, so those values stay in effect for later calls. Each access turns the CST_HKEY root
' into a .NET RegistryKey through convertWIN322NETRegistryKey, except GetDwordRegistryValue, which
' calls the native advapi32 functions directly.
Option Explicit On 

Imports System.Runtime.InteropServices
Imports Microsoft.Win32


Imports Microsoft.Win32.RegistryKey

Public Class CRegSettings

    ''' <summary>
    ''' Win32 registry option, access-right and error codes. REG_OPTION_NON_VOLATILE,
    ''' REG_OPTION_RESERVED, KEY_READ and ERROR_SUCCESS are passed to or compared with the native
    ''' calls in GetDwordRegistryValue.
    ''' </summary>
    Private Const REG_CREATED_NEW_KEY As Short = &H1
    Private Const REG_OPENED_EXISTING_KEY As Short = &H2
    Private Const REG_OPTION_RESERVED As Short = &H0
    Private Const REG_OPTION_NON_VOLATILE As Short = &H0
    Private Const REG_OPTION_VOLATILE As Short = &H1
    Private Const REG_OPTION_CREATE_LINK As Short = &H2
    Private Const REG_OPTION_BACKUP_RESTORE As Short = &H4
    Private Const DELETE As Integer = &H10000
    Private Const READ_CONTROL As Integer = &H20000
    Private Const WRITE_DAC As Integer = &H40000
    Private Const WRITE_OWNER As Integer = &H80000
    Private Const SYNCHRONIZE As Integer = &H100000
    Private Const STANDARD_RIGHTS_READ As Integer = &H20000
    Private Const STANDARD_RIGHTS_WRITE As Integer = &H20000
    Private Const STANDARD_RIGHTS_EXECUTE As Integer = &H20000
    Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Private Const STANDARD_RIGHTS_ALL As Integer = &H1F0000
    Private Const SPECIFIC_RIGHTS_ALL As Short = &HFFFFS
    Private Const KEY_QUERY_VALUE As Short = &H1
    Private Const KEY_SET_VALUE As Short = &H2
    Private Const KEY_CREATE_SUB_KEY As Short = &H4
    Private Const KEY_ENUMERATE_SUB_KEYS As Short = &H8
    Private Const KEY_NOTIFY As Short = &H10
    Private Const KEY_CREATE_LINK As Short = &H20
    Private Const KEY_READ As Integer = &H20019
    Private Const KEY_WRITE As Integer = &H20006
    Private Const KEY_ALL_ACCESS As Integer = &HF003F
    Private Const KEY_EXECUTE As Integer = &H20019
    Private Const ERROR_SUCCESS As Short = 0
    Private Const ERROR_MORE_DATA As Short = 234
    Private Const REG_SZ As Short = &H1

    ''' <summary>
    ''' Root hive as the signed Integer value of a CST_HKEY member. The hKey setter keeps it within
    ''' that enum's range.
    ''' </summary>
    Private m_HKey As Integer
    Private m_MSubKey As String             ' BDC, BSC, MSC, OMC :
    Private m_Company As String          ' Product name : BSS, MSS, OMC, BDC, RES....
    Private m_AppName As String
    ''' <summary>
    ''' Full cached path "top\company\app". SubKeyNew rebuilds it, and it must be refreshed whenever
    ''' one of its three parts changes, or reads and writes go to the old path.
    ''' </summary>
    Private m_sSubKey As String


    Private Const defCompany As String = "Lormevan"
    ''' <summary>
    ''' Default root. The hKey setter also falls back to it for out-of-range values.
    ''' </summary>
    Private defHKey As Integer = CST_HKEY.HKEY_CURRENT_USER
    Private Const defMSubKey As String = "Software" 'set product prdouct type
    ''' <summary>
    ''' Log sink for the exceptions caught in DeleteSetting and GetSetting.
    ''' </summary>
    Private MyGLog As New AocCommon.Log
    '-- reg utilisé
    '--HKEY_CLASSES_ROOT 
    '--HKEY_CURRENT_USER 
    '--HKEY_LOCAL_MACHINE 
    '--HKEY_USERS 
    '-- reg non utilisé
    '--HKEY_CURRENT_CONFIG 
    '--HKEY_DYN_DATA 
    '--HKEY_PERFORMANCE_DATA

    Private Declare Ansi Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As IntPtr) As Integer
    ''' <summary>
    ''' Ansi entry points of the native registry API, used only by GetDwordRegistryValue with raw
    ''' root handles.
    ''' </summary>
    Private Declare Ansi Function RegQueryValueEx Lib "advapi32.dll" Alias "RegQueryValueExA" (ByVal hKey As IntPtr, ByVal lpValueName As String, ByVal lpReserved As Integer, ByRef lpType As Integer, ByRef lpData As Long, ByRef lpcbData As Integer) As Integer
    Private Declare Ansi Function RegCloseKey Lib "advapi32.dll" Alias "RegCloseKey" (ByVal hKey As IntPtr) As Integer


    ''' <summary>
    ''' Predefined root handles. As Integer literals these hex values are negative, from -2147483648
    ''' for HKEY_CLASSES_ROOT up to -2147483642 for HKEY_DYN_DATA, so their signed order matches
    ''' their listed order.
    ''' </summary>
    Enum CST_HKEY
        HKEY_CLASSES_ROOT = &H80000000
        HKEY_CURRENT_USER = &H80000001
        HKEY_LOCAL_MACHINE = &H80000002
        HKEY_USERS = &H80000003
        HKEY_PERFORMANCE_DATA = &H80000004
        HKEY_CURRENT_CONFIG = &H80000005
        HKEY_DYN_DATA = &H80000006
    End Enum


    Public Sub New()
        ' Sets the default root, top key, company and application name, then builds the cached
        ' path.
        Initialize()

    End Sub

    Private Sub Initialize()
        m_HKey = defHKey
        m_MSubKey = defMSubKey
        m_Company = defCompany
        ' GetExecutingAssembly is the assembly that holds this class, so the default application
        ' name is the ProductName of this library's file, not of the calling program.
        m_AppName = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductName
        Call SubKeyNew()
    End Sub


    Property hKey() As CRegSettings.CST_HKEY
        Get
            Return CType(m_HKey, CST_HKEY)
        End Get
        Set(ByVal Value As CST_HKEY)
            ' The range test relies on the signed values. For example, 0 is greater than
            ' -2147483642, so setting 0 falls back to HKEY_CURRENT_USER.
            If Value >= CST_HKEY.HKEY_CLASSES_ROOT And Value <= CST_HKEY.HKEY_DYN_DATA Then
                m_HKey = CType(Value, Integer)
            Else
                m_HKey = defHKey
            End If
        End Set
    End Property

    Property MSubKey() As String
        Get
            Return m_MSubKey
        End Get
        Set(ByVal Value As String)
            ' Len is tested before Trim, so a whitespace-only value passes the test and is stored
            ' as an empty string. Only a truly empty value selects the default.
            If Len(Value) Then
                m_MSubKey = Trim(Value)
            Else
                m_MSubKey = defMSubKey
            End If
            ' Keeps the cached path in step with the new top key.
            SubKeyNew()
        End Set
    End Property

    Property Company() As String
        Get
            Return m_Company
        End Get
        Set(ByVal Value As String)
            ' Same rule as MSubKey: a null or empty value restores the default company, and any
            ' other value is trimmed.
            If Len(Value) Then
                m_Company = Trim(Value)
            Else
                m_Company = defCompany
            End If
            SubKeyNew()
        End Set
    End Property
    Property AppName() As String
        Get
            Return m_AppName
        End Get
        Set(ByVal Value As String)
            ' An empty value re-reads the ProductName default used in Initialize.
            If Len(Value) Then
                m_AppName = Trim(Value)
            Else
                m_AppName = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductName
            End If

            SubKeyNew()
        End Set
    End Property
    ''' <summary>
    ''' Maps a CST_HKEY root to the matching shared Registry field. Callers ignore the result, which
    ''' is True in every case, and an unknown root leaves rKey as Nothing.
    ''' </summary>
    Private Function convertWIN322NETRegistryKey(ByVal hRoot As CST_HKEY, ByRef rKey As Microsoft.Win32.RegistryKey) As Boolean
        Select Case hRoot
            Case CST_HKEY.HKEY_CLASSES_ROOT
                rKey = Registry.ClassesRoot
            Case CST_HKEY.HKEY_CURRENT_USER
                rKey = Registry.CurrentUser
            Case CST_HKEY.HKEY_LOCAL_MACHINE
                rKey = Registry.LocalMachine
            Case CST_HKEY.HKEY_USERS
                rKey = Registry.Users
            Case CST_HKEY.HKEY_PERFORMANCE_DATA
                rKey = Registry.PerformanceData
            Case CST_HKEY.HKEY_CURRENT_CONFIG
                rKey = Registry.CurrentConfig
            Case CST_HKEY.HKEY_DYN_DATA
                rKey = Microsoft.Win32.Registry.DynData
            Case Else
                rKey = Nothing
        End Select
        Return True
    End Function
    ''' <summary>
    ''' With Key, deletes that value inside the Section subkey. Without Key, Section itself is taken
    ''' as a value name directly under the application key. A missing key is skipped. Exceptions,
    ''' such as DeleteValue on a missing value, are logged and still give True.
    ''' </summary>
    Function DeleteSetting(ByVal Section As String, Optional ByVal Key As String = "") _
     As Boolean

        Dim hSection As RegistryKey = Nothing

        Try
            convertWIN322NETRegistryKey(m_HKey, hSection)
            If Key.Length Then
                Dim hKey As RegistryKey = hSection.OpenSubKey(SubKey(Section), True)

                If Not hKey Is Nothing Then
                    ' "*" becomes the empty name, the key's unnamed default value.
                    If Key = "*" Then Key = ""
                    hKey.DeleteValue(Key)
                    hKey.Close()
                End If
            Else
                ' SubKey of an empty string is the bare application path, so the deleted value
                ' sits beside the sections rather than in one.
                Dim hKey As RegistryKey = hSection.OpenSubKey(SubKey(vbNullString), True)
                If Not hKey Is Nothing Then
                    hKey.DeleteValue(Section)
                    hKey.Close()
                End If

            End If

        Catch Ex As Exception
            MyGLog.Add(AocCommon.Assembly.aCregsettings, AocCommon.Severity.BUG, AocCommon.Category.ERR, Ex.ToString)
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Same delete logic as DeleteSetting, but first sets hKey and AppName on the instance, which
    ''' also rebuilds the cached path for later calls. Nothing is caught here, so a missing value's
    ''' exception reaches the caller.
    ''' </summary>
    Function DeleteKey(ByVal hKey As Integer, ByVal AppName As String, ByVal Section As String, Optional ByVal Key As String = "") _
              As Boolean
        Me.hKey = hKey
        Me.AppName = AppName

        Dim FKey As Microsoft.Win32.RegistryKey = Nothing
        convertWIN322NETRegistryKey(m_HKey, FKey)
        If Len(Key) Then


            Dim hKeyS As Microsoft.Win32.RegistryKey = FKey.OpenSubKey(SubKey(Section), True)
            If Not hKeyS Is Nothing Then
                If Key = "*" Then Key = ""
                hKeyS.DeleteValue(Key)
                hKeyS.Close()
            End If
        Else
            Dim hKeyS As Microsoft.Win32.RegistryKey = FKey.OpenSubKey(SubKey(vbNullString), True)
            If Not hKeyS Is Nothing Then
                hKeyS.DeleteValue(Section)
                hKeyS.Close()
            End If

        End If

        DeleteKey = True

    End Function

    ''' <summary>
    ''' Probes write access by opening the root's "Software" key writable. Success gives True, and a
    ''' SecurityException gives False. Other exceptions propagate.
    ''' </summary>
    Function IsUserAdmin(ByVal hKey As Integer, ByVal AppName As String, ByVal Section As String) _
              As Boolean
        Dim FKey As Microsoft.Win32.RegistryKey = Nothing
        convertWIN322NETRegistryKey(hKey, FKey)
        Try

            Dim hKeyS As Microsoft.Win32.RegistryKey = FKey.OpenSubKey(defMSubKey, True)
            IsUserAdmin = True

            hKeyS.Close()
        Catch ex_Security As System.Security.SecurityException
            IsUserAdmin = False
        End Try

    End Function

    ''' <summary>
    ''' Switches the instance to the given root and application, which stay set afterwards, then
    ''' reads through GetSetting.
    ''' </summary>
    Function GetSettingFromHKey(ByVal hKey As Integer, ByVal AppName As String, ByVal Section As String, ByVal Key As String, Optional ByVal strDefault As String = "") _
            As String

        ' Returns value of a registry key
        ' value from lpName param or Default param
        Me.hKey = hKey
        Me.AppName = AppName

        GetSettingFromHKey = GetSetting(Section, Key, strDefault)


    End Function

    ''' <summary>
    ''' Same switch as GetSettingFromHKey, then reads through GetSettingLong. The Integer result is
    ''' returned as its string form.
    ''' </summary>
    Function GetSettingLongFromHKey(ByVal hKey As Integer, ByVal AppName As String, ByVal Section As String, ByVal Key As String, Optional ByVal strDefault As String = "") _
           As String

        ' Returns value of a registry key
        ' value from lpName param or Default param
        Me.hKey = hKey
        Me.AppName = AppName

        GetSettingLongFromHKey = GetSettingLong(Section, Key, strDefault)


    End Function

    ''' <summary>
    ''' Returns the stored value converted with CInt. The start value is CInt(strDefault), or -1
    ''' when strDefault is empty, and this conversion runs outside the Try, so strDefault must be
    ''' numeric text. For example, a stored "42" gives 42, and a missing value with strDefault "7"
    ''' gives 7.
    ''' </summary>
    Function GetSettingLong(ByVal Section As String, ByVal Key As String, Optional ByVal strDefault As String = "") _
            As Integer
        'Sub-routine to Query the registry based on location set with

        'hSection and Section

        'hSection is a registry key from the MicroSoft for constans.

        'System Registry keys are:

        'HKEY_CURRENT_USER = &H80000001

        'HKEY_LOCAL_MACHINE = &H80000002

        ' Returns value of a registry key
        ' value from lpName param or Default param
        If Len(strDefault) Then GetSettingLong = CInt(strDefault) Else GetSettingLong = -1

        Dim hKey As RegistryKey
        Dim FKey As RegistryKey = Nothing
        convertWIN322NETRegistryKey(m_HKey, FKey)


        hKey = Nothing
        ' A failure to open the key is ignored, and the method returns the default, or -1 when
        ' none is given.
        Try
            hKey = FKey.OpenSubKey(SubKey(Section), False)
            ' "*" becomes Nothing, so GetValue reads the key's unnamed default value.
            If Key = "*" Then Key = vbNullString
        Catch ex As Exception

        End Try

        If Not hKey Is Nothing Then
            ' An empty or missing value keeps the start value. A non-empty value that is not
            ' numeric makes CInt throw to the caller.
            If CStr(hKey.GetValue(Key)) <> "" Then
                GetSettingLong = CInt(hKey.GetValue(Key))
            End If
            hKey.Close()
        End If

    End Function
    ''' <summary>
    ''' Returns the string stored in Section\Key under the cached path, or strDefault when the key
    ''' or value is absent. Exceptions are logged with the section, key, company and application,
    ''' and the opened key is closed before strDefault is returned.
    ''' </summary>
    Function GetSetting(ByVal Section As String, _
    ByVal Key As String, Optional ByVal strDefault As String = "") _
                 As String
        'Sub-routine to Query the registry based on location set with
        'hSection and Section
        'hSection is a registry key from the MicroSoft for constans.
        'System Registry keys are:
        'HKEY_CURRENT_USER = &H80000001
        'HKEY_LOCAL_MACHINE = &H80000002

        ' Returns value of a registry key
        ' value from lpName param or Default param
        Dim theValue As String = strDefault
        Dim hKey As RegistryKey
        Dim FKey As RegistryKey = Nothing
        convertWIN322NETRegistryKey(m_HKey, FKey)

        hKey = Nothing

        Try
            hKey = FKey.OpenSubKey(SubKey(Section), False)
            If Key = "*" Then Key = vbNullString
            If Not hKey Is Nothing Then
                ' An empty stored value returns strDefault as if it were missing.
                If CStr(hKey.GetValue(Key)) <> "" Then
                    theValue = CType(hKey.GetValue(Key), String)
                End If


                hKey.Close()
            End If
        Catch ex As Exception
            MyGLog.Add(AocCommon.Assembly.aCregsettings, AocCommon.Severity.BUG, AocCommon.Category.ERR, "GetSetting exception, Request section: " + Section + "-  Key: " + Key + "- in Company " + m_Company + "- Appname " + m_AppName + ex.ToString)

            If Not hKey Is Nothing Then hKey.Close()

        End Try

        GetSetting = theValue


    End Function


    ''' <summary>
    ''' Switches root and application on the instance, then writes strDefault as the value itself,
    ''' so an empty strDefault deletes the value.
    ''' </summary>
    Function SaveSettingToHKey(ByVal hKey As Integer, ByVal AppName As String, ByVal Section As String, ByVal Key As String, Optional ByVal strDefault As String = "") _
                               As Boolean

        Me.hKey = hKey
        Me.AppName = AppName

        SaveSettingToHKey = SaveSetting(Section, Key, strDefault)

    End Function
    ''' <summary>
    ''' CreateSubKey opens the section writable and creates any missing levels of the path first. An
    ''' empty Setting removes the value, with no error if it is absent. Any other Setting is stored
    ''' as a string. Nothing is caught here.
    ''' </summary>
    Function SaveSetting(ByVal Section As String, ByVal Key As String, ByVal Setting As String) _
               As Boolean
        'Sub-routine to set the registry based on location set with
        'hSection and Section
        'hSection is a registry key from the MicroSoft for constans.
        'System Registry keys are:
        'HKEY_CURRENT_USER = &H80000001
        'HKEY_LOCAL_MACHINE = &H80000002

        Dim theKey As RegistryKey
        Dim FKey As RegistryKey = Nothing
        convertWIN322NETRegistryKey(m_HKey, FKey)
        theKey = FKey.CreateSubKey(SubKey(Section))
        If Key = "*" Then Key = ""
        If Len(Setting) = 0 Then
            theKey.DeleteValue(Key, False)
        Else
            theKey.SetValue(Key, Setting)
        End If

        theKey.Close()
        FKey.Close()

        SaveSetting = True

    End Function
    ''' <summary>
    ''' Adds "\Section" to the cached path, or returns the path alone for an empty or null section.
    ''' For example, a path of "Software\Company\App" and a section "Window" give
    ''' "Software\Company\App\Window".
    ''' </summary>
    Private Function SubKey(Optional ByVal Section As String = "") As String

        If Len(Section) Then
            SubKey = m_sSubKey + "\" + Section

        Else
            SubKey = m_sSubKey
        End If

    End Function

    Private Sub SubKeyNew()
        ' The single place where the path is assembled. Initialize and each of the three string
        ' setters call it.
        m_sSubKey = m_MSubKey + "\" + m_Company + "\" + m_AppName
    End Sub

    ' Wrapper to the basic functions
    Public Function bGetSetting(ByVal Section As String, ByVal Key As String, Optional ByVal sDefault As Short = 0) _
            As Boolean

        ' Return a boolean value from the registry

        Dim sValue As String

        ' Any non-zero default becomes "1", so it reads back as True.
        If sDefault = 0 Then
            sValue = "0"
        Else
            sValue = "1"
        End If

        sValue = GetSetting(Section, Key, sValue)
        ' Only a leading "0" gives False. For example, "0", "05" and "0abc" give False, while "1",
        ' "yes" and "-0" give True. A missing or empty value uses the default's "0" or "1".
        If Left(sValue, 1) = "0" Then
            bGetSetting = False
        Else
            bGetSetting = True
        End If

    End Function

    ' Wrapper to the basic functions
    Public Function iGetSetting(ByVal Section As String, ByVal Key As String, Optional ByVal strDefault As Short = 0) _
            As Short

        Dim i As Short, retVal As Short, nSign As Short
        Dim c As Short
        Dim strValue As String

        ' Return an integer value from the registry

        nSign = 1 ' positive
        ' An overflow of the Short accumulator jumps to BadReadReg, which returns the digits
        ' gathered so far. For example, "40000" gives 4000, because 4000*10 does not fit in a
        ' Short.
        On Error GoTo BadReadReg

        strValue = GetSetting(Section, Key, CStr(strDefault))
        ' Parses by hand. A sign counts only at position 1. A sign found later is skipped without
        ' ending the loop, so "1-2" gives 12. The first other character stops parsing, so "-12x5"
        ' gives -12.
        For i = 1 To Len(strValue)
            c = Asc(Mid(strValue, i, 1))
            Select Case c
                Case Asc("-")
                    If i = 1 Then nSign = -1
                Case Asc("+")
                    If i = 1 Then nSign = 1
                Case 48 To 57
                    retVal = retVal * 10 + (c - 48)
                Case Else
                    Exit For
            End Select
        Next
BadReadReg:
        iGetSetting = retVal * nSign
        Exit Function

    End Function
    ''' <summary>
    ''' Reads a 4-byte value straight from the native API, with hKey as a raw root handle. It
    ''' returns the data on success and -1 if opening or querying fails. RegCloseKey runs on both
    ''' paths.
    ''' </summary>
    Public Function GetDwordRegistryValue(ByVal hKey As Integer, ByVal KeyName As String, ByVal ValueName As String, Optional ByVal DefaultValue As String = "") As Long


        Dim hKeyResult As IntPtr
        Dim resultType As Long
        Dim resultData As Long
        Dim sizeOfResultData As Long

        ' Buffer size in bytes handed to RegQueryValueEx, which matches a DWORD.
        sizeOfResultData = 4

        If RegOpenKeyEx(New IntPtr(hKey), KeyName, REG_OPTION_NON_VOLATILE, KEY_READ, hKeyResult) = ERROR_SUCCESS Then
            If RegQueryValueEx(hKeyResult, ValueName, REG_OPTION_RESERVED, resultType, resultData, sizeOfResultData) _
              = ERROR_SUCCESS Then

                GetDwordRegistryValue = resultData

            Else
                GetDwordRegistryValue = -1
            End If

        Else
            GetDwordRegistryValue = -1
        End If

        Call RegCloseKey(hKeyResult)

    End Function


End Class

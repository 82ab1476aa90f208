' Drives a native signalling library for an extension whose login equals the EdnIP value stored
' under the Provider registry key, and links it to an external handset object. IPSetInit compares
' the two logins and, on a match, calls StartIpApi, which loads UASig.dll, picks the stack mode
' from whether an AbersOff registry key exists, runs InitTSCIP and registers a thread-pool wait
' that calls IPAPITimerProc every 1000 ms. That callback pulls messages with ReceiveUAMessage,
' maps their error codes to texts from Cstasp.ini and publishes them as the extension's ERROR_VOIP
' custom property, unless m_DeleteIpApiMsg, toggled by the extension's connection state, says to
' drop them. m_bEdnIp gates most public methods, and m_Hlibrary records whether the library is
' loaded. IPSetClose undoes StartIpApi in reverse order: stop the poll, call CloseTSCIP, free the
' library, then release the handset capture.
Option Explicit On
Imports System.Runtime.Remoting.Messaging
Imports System.Runtime.InteropServices
Imports System.Threading
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

<ComClass(IpApi.ClassId, IpApi.InterfaceId, IpApi.EventsId)> _
<ComVisible(True)> Public Class IpApi
    Implements IDisposable
#Region "Public / private Const"

    ' IpApi.dll returns
    <ComVisible(True), Guid("38EF4C0A-2A79-4a14-8B90-BEBD5012EBA2")> _
    Public Enum ipApiError
        ''' <summary>
        ''' Codes returned by the native calls and carried in received messages: StartIpApi compares
        ''' InitTSCIP's result with Success, and IPAPITimerProc compares message bytes with
        ''' ErrorMedia and TscipConnected.
        ''' </summary>
        Success = 0
        ErrorLoadAbersLib = 128
        ErrorNoMacAddress = 129
        ErrorIplanMulticastNotFound = 144
        ErrorIplanNotFound = 145
        ErrorConnectionFailed = 146
        ErrorInternalFailed = 147
        ErrorTscipAlreadyInitialized = 148
        ErrorNoLicense = 149
        ErrorIplanConnectionLost = 150
        TscipConnected = 151
        Disconnected = 152
        ErrorMedia = 153
        ErrorNetwork = 154
        IplanReset = 155
        ErrorBadParamFlag = 156
        ErrorPbxNotRepond = 157
        ErrorIpApiInternal = 256

        ''' <summary>
        ''' Evaluates to 424.
        ''' </summary>
        ErrorIncorrectIpEdn = 400 + 24
        ''' <summary>
        ''' StartIpApi returns this when LoadLibrary gives a zero handle for UASig.dll.
        ''' </summary>
        ErrorLoadUaSig = 511
   End Enum

#End Region

    ''' <summary>
    ''' Passed as the first (mode) argument of InitTSCIP in StartIpApi.
    ''' </summary>
    Public Const THIRD_PARTY As Integer = 2
#Region "IP API Library    Version 1.0    2004/05/07"

    ''' <summary>
    ''' StartIpApi passes this to SetStack when the AbersOff registry key opens successfully.
    ''' </summary>
    Public Const IF_IP_API As Integer = 1
    ''' <summary>
    ''' StartIpApi passes this to SetStack when the AbersOff registry key cannot be opened, which
    ''' includes the case where it does not exist.
    ''' </summary>
    Public Const IF_ABERS As Integer = 2

#End Region

    ''' <summary>
    ''' Compared with the return of RegOpenKeyEx, which gives 0 when the key was opened.
    ''' </summary>
    Public Const ERROR_SUCCESS As Integer = 0
    ''' <summary>
    ''' Read-only access mask requested when StartIpApi probes for the AbersOff key.
    ''' </summary>
    Public Const KEY_READ As Integer = &H20000

    Public Const CONFIG_DIALER_EXTERNAL_HANDSET_KEY As String = "ExtHandSet"
    Public Const CONFIG_DIALER_EXTERNAL_HANDSET_CHANGE As Integer = 32
    Public Const CONFIG_DIALER_EXTERNAL_HANDSET_PORT_KEY As String = "ExtHandSetPort"
    Public Const CONFIG_DIALER_EXTERNAL_HANDSET_USB_KEY As String = "ExtHandSetUSB"
    Public Const CONFIG_DIALER_FORCE_PREFIX_DEFAULT As Integer = 5
    ''' <summary>
    ''' Registry value name that IPSetInit reads under Settings and then writes back, feeding
    ''' SetForcePrefix.
    ''' </summary>
    Public Const CONFIG_DIALER_FORCE_PREFIX_KEY As String = "AddOutsidePrefixOverNDigits"
    Public Const CONFIG_DIALER_FORCE_PREFIX_CHANGE As Integer = 64

#Region " Import DLLs "

    ' API functions
    Declare Function RegOpenKeyEx Lib "advapi32.dll" Alias "RegOpenKeyExA" (ByVal hKey As IntPtr, ByVal lpSubKey As String, ByVal ulOptions As Integer, ByVal samDesired As Integer, ByRef phkResult As IntPtr) As Integer
    Declare Function RegCloseKey Lib "advapi32.dll" (ByVal hKey As IntPtr) As Integer
    Declare Function LoadLibrary Lib "kernel32" Alias "LoadLibraryA" (ByVal lpLibFileName As String) As IntPtr
    Declare Function FreeLibrary Lib "kernel32" (ByVal hLibModule As IntPtr) As Integer
    ''' <summary>
    ''' Callers treat a return of 0 as success and any other value as an error code.
    ''' </summary>
    Declare Function TestWave Lib "UASig.dll" (ByVal lWave As Integer) As Integer
    Declare Sub CloseTSCIP Lib "UASig.dll" ()
    Declare Sub LoadAudioProperties Lib "UASig.dll" (ByVal lpAudioFileName As String)
    Declare Function SetStack Lib "UASig.dll" (ByVal lModeStack As Integer) As Integer
    ''' <summary>
    ''' The first byte of the caller's array is passed by reference, so the native side writes into
    ''' the managed buffer starting at index 0; the length argument comes back updated.
    ''' </summary>
    Declare Sub ReceiveUAMessage Lib "UASig.dll" (ByRef ThreadData2 As Byte, ByRef lThreadLong2 As Integer)
    Declare Function VTAIdle Lib "UASig.dll" () As Integer
    ''' <summary>
    ''' lpSegmentSize is passed by reference, so the native side can write a value back into the
    ''' caller's variable.
    ''' </summary>
    Declare Function InitTSCIP Lib "UASig.dll" (ByVal lMode As Integer, ByVal lCodec As Integer, ByVal spIpAddress As String, ByRef lpSegmentSize As Integer, ByVal hwnd As Integer) As Integer


    ' Window API to access to INI file
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias _
    "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal _
    lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As _
    String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer


#End Region

#Region "Members variables"

    ''' <summary>
    ''' COM identities referenced by the ComClass attribute on the class; changing any of them
    ''' changes how COM clients find the class and its interfaces.
    ''' </summary>
    Friend Const ClassId As String = "9A37F41E-BC30-43cf-8164-D2E46C73B647"
    Friend Const InterfaceId As String = "7EDD5508-22EC-4e5a-9D0E-5F14A69A6739"
    Friend Const EventsId As String = "5F5AB7A2-33DC-4da2-9F5A-EB097002E2C3"


#End Region

    '**********************************************
    ' Class constructor
    '**********************************************

    ' To initialize all IPTelService class variables
    Private Sub Initialize()
    End Sub
    ''' <summary>
    ''' Keeps the extension (whose PropertyChange event is handled below), copies its call
    ''' collection, which stays Nothing when Ext is Nothing, and creates the IPPhoneForm whose
    ''' window handle SetExtHandset gives to the handset capture.
    ''' </summary>
    Public Sub New(ByVal Ext As ExtensionItem)
        Initialize()
        m_Extension = Ext

        If Not (Ext Is Nothing) Then
            m_CallItems = Ext.CallItems
        End If

        Me.m_IPPhoneForm = New IPPhoneForm
    End Sub
    ''' <summary>
    ''' Private, so outside code cannot create an instance without an extension.
    ''' </summary>
    Private Sub New()
    End Sub
    Private Sub Terminate()

    End Sub

    ''' <summary>
    ''' Set at the end of Dispose(Boolean) so repeated Dispose calls release nothing twice.
    ''' </summary>
    Private m_disposed As Boolean = False
    ''' <summary>
    ''' EdnIP value read from the registry by IPSetInit and compared with the extension's login; an
    ''' empty default never matches a non-empty login.
    ''' </summary>
    Private m_Edn As String
    Private MyHandSetUsbType As Integer
    Private m_bCaptureDone As Boolean

    ''' <summary>
    ''' Owned here: created in the constructor and disposed only on the managed Dispose path.
    ''' </summary>
    Private WithEvents m_IPPhoneForm As IPPhoneForm

    '    /*
    '    *   Dispose(bool disposing) executes in two distinct scenarios.
    '    *   If disposing equals true, the method has been called directly
    '    *   or indirectly by a user's code; managed and unmanaged resources
    '    *   can be disposed.
    '    *   If disposing equals false, the method has been called by the 
    '    *   runtime from inside the finalizer and you should not reference 
    '    *   other objects; only unmanaged resources can be disposed.
    '    */
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Runs the shared cleanup with managed resources included, then tells the garbage
        ' collector that no finalization is needed for this instance.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The timer is unregistered and its wait event closed whatever the disposing flag, and
    ''' m_disposed makes later calls do nothing.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Without this guard a second call would dispose the form again and close the event a
        ' second time.
        If Not (Me.m_disposed) Then
            If (disposing) Then
                ' Release all managed resources here
                m_IPPhoneForm.Dispose()
            End If
            ' Release all unmanaged resources here

            If Not m_IpAPITimerProcHandle Is Nothing Then
                ' Passing Nothing means no wait object is signalled when unregistration completes,
                ' so the call does not block on a callback that may be running.
                m_IpAPITimerProcHandle.Unregister(Nothing)
                m_IpAPITimerProcHandle = Nothing
            End If
            m_IpAPITimerEvt.Close()

        End If
        Me.m_disposed = True
    End Sub 'Dispose
#Region "Timer definition for DTMF capture by Handset "
    ''' <summary>
    ''' Set while IPAPITimerProc is reading and processing a message, so a callback that starts
    ''' during that time skips its turn instead of calling ReceiveUAMessage concurrently.
    ''' </summary>
    Private m_bWaitingRes As Object = False
    ''' <summary>
    ''' Nothing in this class sets this event, so the wait registered in StartIpApi times out every
    ''' 1000 ms and IPAPITimerProc runs as a periodic poll.
    ''' </summary>
    Private m_IpAPITimerEvt As New AutoResetEvent(False)
    ''' <summary>
    ''' Registration handle for the poll; StartIpApi unregisters any earlier one before replacing
    ''' it, and IPSetClose and Dispose unregister it and set it to Nothing.
    ''' </summary>
    Private m_IpAPITimerProcHandle As RegisteredWaitHandle
#End Region

#Region " Media functions "

    '*****************************
    '* Create information tones  *
    '*****************************
    <ComVisible(False)> Public Function TestingWave() As Integer

        ' Acts only for an IP line: calls TestWave and, on a nonzero result, logs and shows the
        ' error texts; returns TestWave's result, or 0 when m_bEdnIp is False.
        Dim ret As Integer = 0
        Dim errStr As String
        Dim spError As String = ""
        Dim theErrTyp As Integer
        Dim theErr As Integer = 0
        Dim Idx As Integer
        Dim ChunkOfString As String
        Dim theErrorStr As String = ""
        Dim iniKey As String

        ' Fixed 50-character buffer that GetPrivateProfileString fills; longer INI values are cut
        ' short, because the buffer length is passed as nSize.
        ChunkOfString = Space(50)

        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- TestingWave() Enter")
        Try

            ' IP
            '-----
            If m_bEdnIp Then

                ' Test if the phone has been lifted or not

                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API TestWave start")

                ' theErr is 0 here, the same argument OffHookHandset passes.
                ret = TestWave(theErr)

                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API TestWave end")
                If ret = 0 Then
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API TestWave is Success")
                Else
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IP API TestWave is KO")

                    theErrTyp = 1
                    ' Keys here use hexadecimal, so ret = 145 looks up "ERR_91"; IPAPITimerProc
                    ' builds its keys in decimal instead.
                    iniKey = "ERR_" & Hex(ret)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrStr = " & iniKey)

                    ' read error report in ini file
                    Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "N/A", ChunkOfString, ChunkOfString.Length, "Cstasp.ini")
                    If Idx <> 0 Then
                        ' Only the first Idx characters are kept, so text left in the reused
                        ' buffer from an earlier, longer read does not leak into this value.
                        spError = Trim(Mid(ChunkOfString, 1, Idx))
                        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrReport = " & spError)
                    End If

                    iniKey = "ERRLABEL_" & Hex(ret)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrStr = " & iniKey)

                    'readError detail in ini file
                    Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "N/A", ChunkOfString, ChunkOfString.Length, "Cstasp.ini")
                    If Idx <> 0 Then
                        theErrorStr = Trim(Mid(ChunkOfString, 1, Idx))
                        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrDetail = " & theErrorStr)
                    End If

                    ' create hex error code
                    ' an error code is needed
                    ' to sort drivers errors.
                    errStr = VB6.Format(ret, "02###")

                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrCode = " & errStr)

                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- NumExts(NumExts.PreferredEntryID).LineName = " & m_Extension.UserLogin)

                    ' Add Error dans error trace
                    MyGLog.AddSeparator(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error information")

                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error type   : " & theErrTyp.ToString)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error code   : " & errStr)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "error detail : " & theErrorStr)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error report : " & spError)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Line         : " & m_Extension.UserLogin)

                    MyGLog.AddSeparatorEnd(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method)

                    ' The message box is modal, so the calling thread waits here until the user
                    ' closes it.
                    System.Windows.Forms.MessageBox.Show(theErrorStr & vbCrLf & "  " & spError & " - 0x" & Hex(errStr) & "  (" & theErrTyp.ToString & ")", "Line " & m_Extension.UserLogin, Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

                End If

            End If


        Catch ex As Exception
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "TestingWave exception occurs : " & ex.ToString)
        End Try

        Return ret

    End Function


#End Region

    '*********************************************************************
    '*  For Edn logging, if set when use PABX, if not use IP boards    *
    '*********************************************************************
    <ComVisible(False)> _
    Property IsEdnIP() As Boolean
        Get
            ' IPSetInit and StartIpApi set this flag to True; OffHookHandset reads it through this
            ' property, while other methods read the field directly.
            Return (m_bEdnIp)
        End Get
        Set(ByVal Value As Boolean)
            m_bEdnIp = Value
        End Set
    End Property

    ''' <summary>
    ''' WithEvents, so the HookOff and HookOn handlers below are connected to whatever object this
    ''' field holds; IPSetInit creates it and IPSetClose sets it to Nothing.
    ''' </summary>
    Private WithEvents m_MyHandset As audibitlib.HandSet

    Property MyHandset() As audibitlib.HandSet
        Get
            Return (m_MyHandset)
        End Get
        Set(ByVal Value As audibitlib.HandSet)
            m_MyHandset = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores the flag only; unlike ExtHandSet, setting it does not capture or release the device.
    ''' </summary>
    <ComVisible(False)> Property ExtHandSetEnable() As Boolean
        Get
            Return (m_ExtHandSetEnable)
        End Get
        Set(ByVal Value As Boolean)
            m_ExtHandSetEnable = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads the same flag as ExtHandSetEnable, but setting it goes through SetExtHandset, which
    ''' also captures or releases the handset.
    ''' </summary>
    Property ExtHandSet() As Boolean
        Get
            Return (m_ExtHandSetEnable)
        End Get
        Set(ByVal Value As Boolean)
            SetExtHandset(Value)
        End Set
    End Property

    ''' <summary>
    ''' Records the flag first, so it changes even when no handset exists; with a handset present,
    ''' enabling captures it on the form's window handle and port and then puts it on hook, while
    ''' disabling releases the capture. Returns True, including after a logged exception.
    ''' </summary>
    <ComVisible(False)> Public Function SetExtHandset(ByVal HandsetEnable As Boolean, Optional ByVal USBType As Integer = -1) As Object

        Try

            m_ExtHandSetEnable = HandsetEnable

            If Not m_MyHandset Is Nothing Then

                If HandsetEnable Then
                    ' Reading Handle on a Windows Forms form creates its window if it has none
                    ' yet, so the capture always receives a real window handle.
                    MyHandset.Capture(m_IPPhoneForm.Handle.ToInt32, m_MyHandSetPort)
                    If Not m_MyHandset Is Nothing Then
                        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "SetHandSet(OnHookHandSet)")
                        m_MyHandset.OnHookHandset()
                    End If
                Else
                    MyHandset.ReleaseCapture()
                End If

            End If

        Catch ex As Exception
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "SetExtHandset exception occurs : " & ex.ToString)
        End Try

        Return True
    End Function

    ' To have Extension ExtHandSet status
    Private Function GetExtHandSet() As Integer
        ' CInt(True) is -1 in Visual Basic, so this returns -1 when enabled and 0 otherwise.
        Return CInt(ExtHandSetEnable)
    End Function

    ''' <summary>
    ''' Puts value in the bits above the low byte and keeps the low 8 bits: value 5 with
    ''' TranslateOption 3 gives 5*256 Or 3 = 1283. Old upper bits are replaced. A value of 128 or
    ''' more gives at least 32768, which CShort cannot hold, so it throws an OverflowException.
    ''' </summary>
    <ComVisible(False)> Public Sub SetForcePrefix(ByVal value As Long)
        ' Reset bit to ForcePrefixOption.aocForcePrefixLevelOption
        m_Extension.TranslateOption = CShort((value * 256) Or (m_Extension.TranslateOption And 255))
    End Sub

#Region "Varaibles definition"
    ''' <summary>
    ''' Gate for the native and handset paths; stays False unless the login matches EdnIP or
    ''' StartIpApi loads the library.
    ''' </summary>
    Private m_bEdnIp As Boolean
    ''' <summary>
    ''' Port passed to the handset capture; IPSetInit sets it to 0.
    ''' </summary>
    Private m_MyHandSetPort As Long
    Private m_ExtHandSetEnable As Boolean
    ''' <summary>
    ''' Value read from the registry in IPSetInit and passed to SetForcePrefix.
    ''' </summary>
    Private m_AddOutsidePrefixOver As Long
#End Region

    ''' <summary>
    ''' Returns False only when the extension or its login is missing or empty, or when StartIpApi
    ''' fails for a matching login; otherwise it returns True, also after a logged exception.
    ''' iIpApiReturnCode receives StartIpApi's code, or stays 0 when the login does not match.
    ''' </summary>
    <ComVisible(False)> Public Function IPSetInit(ByRef iIpApiReturnCode As Integer) As Boolean


        Dim initOk As Boolean
        Dim ipRegSettings As aocutils.CRegSettings

        Try

            ' Cleared here so the Err.Number test after creating the handset starts from zero.
            Err.Clear()
            iIpApiReturnCode = 0

            ipRegSettings = New aocutils.CRegSettings
            initOk = True

            ' Is a configured Ip API line
            ipRegSettings.Company = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName
            ipRegSettings.AppName = "TSpi_CSTA"

            m_Edn = ipRegSettings.GetSetting("Provider", "EdnIP", "")

            If Not m_Extension Is Nothing Then
                If Not m_Extension.UserLogin Is Nothing Then
                    If m_Extension.UserLogin.Length > 0 Then

                        ' A non-empty login that differs from EdnIP is not an error: initOk stays
                        ' True, the IP and handset steps are skipped, and the prefix setting is
                        ' still read.
                        If m_Extension.UserLogin = m_Edn Then
                            m_bEdnIp = True
                            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- StartIpApi begin with EdnIP = " & m_Extension.UserLogin)
                            ' On a match StartIpApi loads the library and starts the poll; it also
                            ' sets m_bEdnIp again once the library loads.
                            iIpApiReturnCode = StartIpApi(m_Extension.UserLogin)
                            If iIpApiReturnCode <> ipApiError.Success Then
                                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPSetInit - StartIpApi failed with EdnIP = " & m_Extension.UserLogin & " and return code = " & iIpApiReturnCode.ToString())
                                initOk = False
                            End If
                        End If

                    Else
                        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPSetInit - Don't start IPAPI, UserLogin not correct")
                        initOk = False
                    End If
                Else
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPSetInit - Don't start IPAPI, UserLogin is null")
                    initOk = False
                End If
            Else
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPSetInit - Don't start IPAPI, ExtensionItem is null")
                initOk = False
            End If

            If initOk = False Then
                Return (False)
            End If

            If m_bEdnIp Then
                ' Hook events from this object start reaching the handlers below once it is
                ' assigned to the WithEvents field.
                m_MyHandset = New audibitlib.HandSet
                ' The flag is only switched on here, so a True value set earlier is kept when
                ' Installed reports False.
                If m_MyHandset.Installed(True) Then
                    ExtHandSetEnable = True
                End If

                If Err.Number = 0 Then
                    ' For bppiq driver compatibility
                    m_MyHandSetPort = 0
                    ' Reapplies the flag so an installed handset is captured and put on hook
                    ' straight away.
                    SetExtHandset(ExtHandSetEnable)
                Else
                    m_MyHandset = Nothing
                    m_ExtHandSetEnable = False
                    Err.Clear()
                End If
            End If

            ' Force Prefix in App line
            ipRegSettings.AppName = "4902\ValtaZa"

            ' Read under the "4902\ValtaZa" application key, with a default of 0. Saving it
            ' straight back makes the key exist afterwards with the value that was read.
            m_AddOutsidePrefixOver = CLng(ipRegSettings.GetSetting("Settings", CONFIG_DIALER_FORCE_PREFIX_KEY, 0))
            ' With the default 0, SetForcePrefix clears every bit of TranslateOption above the low
            ' byte.
            SetForcePrefix(m_AddOutsidePrefixOver)
            ipRegSettings.SaveSetting("Settings", CONFIG_DIALER_FORCE_PREFIX_KEY, m_AddOutsidePrefixOver)

        Catch ex As Exception
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPSetInit exception occurs : " & ex.ToString)
        End Try

        ' Reached after both success and a caught exception, so only the early Return above yields
        ' False.
        Return True

    End Function

    ''' <summary>
    ''' True when a handset hook event answered or cleared a call, or when HookOn put the handset
    ''' back off hook; StartIpApi resets it to False.
    ''' </summary>
    Public m_bHooKbyHandset As Boolean
    Public m_lNULL As Long

    ''' <summary>
    ''' Module handle from LoadLibrary; any nonzero value means UASig.dll is loaded, and the If
    ''' (m_Hlibrary) tests treat it as True.
    ''' </summary>
    Public m_Hlibrary As Long

    ''' <summary>
    ''' DispId 3 fixes the COM dispatch id of this member. Unlike the other native calls here, it
    ''' does not check m_bEdnIp or m_Hlibrary; the platform loads UASig.dll on first call if it is
    ''' not loaded yet.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(3)> _
    Sub ForceLoadAudioProperties(ByVal filePath As String)
        ' load audio files
        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API LoadAudioProperties start")
        LoadAudioProperties(filePath)
        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API LoadAudioProperties end")
    End Sub

    ''' <summary>
    ''' The poll is stopped first so no callback calls ReceiveUAMessage after CloseTSCIP and
    ''' FreeLibrary. Returns True after a full run and False, the default, when an exception stops
    ''' it partway.
    ''' </summary>
    <ComVisible(False)> Public Function IPSetClose() As Boolean

        Try

            If m_bEdnIp Then

                ' stop the IP API message timer
                If Not m_IpAPITimerProcHandle Is Nothing Then
                    m_IpAPITimerProcHandle.Unregister(Nothing)
                    m_IpAPITimerProcHandle = Nothing
                End If
                ' unload Dll
                If (m_Hlibrary) Then
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API CloseTSCIP start")
                    CloseTSCIP()
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API CloseTSCIP end")
                End If

            End If

            ' FreeLibrary , if loaded
            If (m_Hlibrary) Then
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- FreeLibrary - In ")
                FreeLibrary(m_Hlibrary)
                ' Reset so a repeated IPSetClose, or StartIpApi's cleanup, does not free the
                ' module again.
                m_Hlibrary = 0
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- FreeLibrary - Out ")
            End If

            ' And evaluates both operands, so the Nothing test does not stop the m_bEdnIp read;
            ' both are plain Booleans, so the result is the same.
            If (m_bEdnIp And (m_MyHandset Is Nothing = False)) Then
                m_MyHandset.ReleaseCapture()
                m_MyHandset = Nothing
            End If
            IPSetClose = True


        Catch ex As Exception
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPSetClose exception occurs : " & ex.ToString)
        End Try

    End Function '  IPSetClose()

    ' Device lifted ?
    Private Sub OnPropertyChangeForIPTel(ByRef _Property As ExtensionItem.aocExtensionProperties, ByRef value As Object) Handles m_Extension.PropertyChange
        ' Connected clears m_DeleteIpApiMsg and disconnected sets it, both only on an IP line;
        ' IPAPITimerProc still reads messages but drops them while the flag is True. Connecting,
        ' alerting and other states leave the flag as it was.
        Try
            Select Case _Property
                Case ExtensionItem.aocExtensionProperties.PropConnectionState
                    If Not (value Is Nothing) Then
                        ' A value that cannot convert to Integer throws here and is logged by the
                        ' catch below.
                        Select Case CInt(value)
                            Case ConnectionState.aocConnected
                                ' Handset has been lifted
                                If m_bEdnIp Then
                                    m_DeleteIpApiMsg = False
                                End If
                            Case ConnectionState.aocDisconnected
                                If m_bEdnIp Then
                                    m_DeleteIpApiMsg = True

                                End If
                            Case ConnectionState.aocConnecting
                                ' keep old value of ichaengetics state to be used
                                '    ignore
                            Case ConnectionState.aocAlerting
                                ' keep old value of ichaengetics state to be used
                            Case Else
                                ' Keep old value of ichaengetics state to be used
                        End Select
                    Else
                        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "OnPropertyChangeForIPTel: value is empty")
                    End If

                Case Else
            End Select

        Catch ex As Exception
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "OnPropertyChangeForIPTel exception occurs : " & ex.ToString)
        End Try


    End Sub

    '*************************************
    '* Midle IP Sig DLL functions *
    '*************************************

    Private WithEvents m_Extension As ExtensionItem
    ''' <summary>
    ''' Taken from the extension in the constructor; OffHookHandset, OnHookHandset and the hook
    ''' handlers read calls from it by 1-based index.
    ''' </summary>
    Private WithEvents m_CallItems As CallItems
    Public m_HandsetCallId As Integer
    ''' <summary>
    ''' Starts as False, so messages are processed until the first disconnected state arrives.
    ''' </summary>
    Public m_DeleteIpApiMsg As Boolean
    ''' <summary>
    ''' Address read from Provider\IpAddress in StartIpApi and passed to InitTSCIP.
    ''' </summary>
    Public m_sIpAddress As String
    '*************************************
    '* timer for media controle handset  *
    '*************************************

    Private Sub IPAPITimerProc(ByVal task As Object, ByVal timedOut As Boolean)
        ' Declared with upper bound 256, so the buffer holds 257 bytes, indices 0 through 256.
        Dim bThreadData2(256) As Byte
        Dim iSigData As Integer
        Dim sSigData As String
        Dim lThreadLong1 As Integer
        Dim ii As Integer
        Dim errTyp As Integer
        Dim errDet As String
        Dim errRep As String
        Dim iniKey As String
        Dim Idx As Integer
        Dim tmpBefore As Integer
        Dim Retour As String
        Dim theErr As String

        '
        ' !!!!!!!!!!!you could block the ichaengetics mecanism with MsgBox proc during nTimesLabo IP atency and call time see ichaengetics events !!!!!!!!!
        '

        Try ' une exception a eu lieu
            errDet = ""
            errRep = ""
            iSigData = 0
            sSigData = ""
            ' The native call may overwrite this; afterwards the code treats 0 as no message
            ' received.
            lThreadLong1 = 2
            errTyp = 1

            ' 50-character buffer shared by the three INI lookups below.
            Retour = Space(50)

            If Not m_bWaitingRes Then
                m_bWaitingRes = True

                ' Called even while m_DeleteIpApiMsg is True, so pending messages are still read
                ' and then dropped.
                ReceiveUAMessage(bThreadData2(0), lThreadLong1)

                If Not m_DeleteIpApiMsg Then
                    If Not (lThreadLong1 = 0) Then
                        ' process udp message received ==>> bThreadData2
                        For ii = 0 To lThreadLong1
                            sSigData = sSigData & " 0x" & Hex(bThreadData2(ii))
                        Next ii
                        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "IPAPITimerProc() lThreadLong = " & _
                    CStr(lThreadLong1) & " ThreadData() =" & sSigData)

                        'determine errors Media type
                        tmpBefore = bThreadData2(2)
                        iSigData = tmpBefore
                        If (tmpBefore = ipApiError.ErrorMedia) Then
                            iSigData = bThreadData2(3)
                        End If
                        ' TscipConnected (151) and 0 are not treated as errors, so those messages
                        ' are only traced.
                        If iSigData <> ipApiError.TscipConnected And iSigData <> 0 Then
                            theErr = "  theErr=0x" & Hex(iSigData) & " - " & CStr(iSigData)
                            ' Keys here use decimal, so 146 looks up "ERRTYPE_146". The default
                            ' "4" means a missing type key sets errTyp to 4, and INI text that is
                            ' not numeric makes CInt throw into the catch.
                            iniKey = "ERRTYPE_" & Trim(CStr(iSigData))
                            'read error type in ini file
                            Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "4", Retour, Retour.Length, "Cstasp.ini")
                            If Idx <> 0 Then
                                errTyp = CInt(Trim(Mid(Retour, 1, Idx)))
                                theErr = theErr + "  ErrType = " & CStr(errTyp)
                            End If

                            'read error report in ini file
                            iniKey = "ERR_" & Trim(CStr(iSigData))
                            Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "N/A", Retour, Retour.Length, "Cstasp.ini")
                            If Idx <> 0 Then
                                errRep = Trim(Mid(Retour, 1, Idx))
                                theErr = theErr + "  ErrReport = " & errRep
                            End If
                            iniKey = "ERRLABEL_" & Trim(CStr(iSigData))
                            'readError detail in ini file
                            Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "N/A", Retour, Retour.Length, "Cstasp.ini")
                            If Idx <> 0 Then
                                errDet = Trim(Mid(Retour, 1, Idx))
                                theErr = theErr + "  ErrDetail = " & errDet
                            End If

                            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPAPITimerProc() media error occurs : " & theErr)

                            ' Builds fields joined by '#': outer code, detailed code, type,
                            ' report, detail, for example "153#146#4#<report>#<detail>".
                            theErr = tmpBefore.ToString & "#" & iSigData.ToString & "#" & errTyp.ToString & "#" & errRep & "#" & errDet

                            ' Publishing on the extension is how the error reaches code outside
                            ' this class; no message box is shown here.
                            m_Extension.SetCustomProperty("ERROR_VOIP", theErr)

                        End If

                    End If ' fin processing UDP data received

                End If

                ' Cleared on the normal path and in the catch below, so one failed pass does not
                ' block every later poll.
                m_bWaitingRes = False
            End If
        Catch ex As Exception
            m_bWaitingRes = False
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IPAPITimerProc() exception occurs : " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Loads UASig.dll, sets the stack mode, initializes it with the configured codec and address
    ''' and, on success, starts the poll. Returns Success, InitTSCIP's nonzero code, ErrorLoadUaSig
    ''' when loading fails, or ErrorIpApiInternal on exception; the library is freed on every
    ''' failing path.
    ''' </summary>
    <ComVisible(False)> Public Function StartIpApi(ByVal strEdnIP As String) As Integer

        Dim cIpStack As Integer
        Dim retCode As Integer = 0
        Dim segmentSize As Integer


        Dim HkeyRead As IntPtr
        Dim RetCodeRead As Integer
        Dim baseregKey As String, subKey As String
        Dim ipSettings As String = String.Empty
        Dim ipRegSettings As New aocutils.CRegSettings

        Try

            retCode = ipApiError.Success

            ' Initialize DTMF detection
            m_bCaptureDone = False
            m_bHooKbyHandset = False

            ipRegSettings.Company = System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName
            ipRegSettings.AppName = "TSpi_CSTA"
            segmentSize = 0

            'Labo IP 1.3 Initialisation of Abers registr parameter for X-Ten support 
            'Labo IP 1.3.12 Initialisation of Abers registr parameter for X-Ten support 
            RetCodeRead = 0
            ' LoadLibrary returns a zero handle when UASig.dll cannot be loaded; the Else branch
            ' handles that.
            m_Hlibrary = LoadLibrary("UASig.dll")
            If m_Hlibrary <> 0 Then
                'STOP Labo IP 1.3
                ' Init TSCIP with physical appliance
                m_sIpAddress = ipRegSettings.GetSetting("Provider", "IpAddress", "")
                ' Set as soon as the library loads, before InitTSCIP has succeeded.
                m_bEdnIp = True

                ipSettings = ipRegSettings.GetSetting("Provider", "Codec", "0")
                ' Values outside 0 to 10 fall back to "0"; Val of text that is not numeric is 0,
                ' so such text also ends up as codec 0.
                If Val(ipSettings) < 0 Or Val(ipSettings) > 10 Then
                    ipSettings = "0"
                End If

                baseregKey = "Software\" + System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName
                subKey = baseregKey + "\TSpi_CSTA\Provider\AbersOff"
                ' Only whether the key can be opened under HKEY_CURRENT_USER matters; its contents
                ' are not read, and the handle is closed right away when it opens.
                RetCodeRead = RegOpenKeyEx(New IntPtr(aocutils.CRegSettings.CST_HKEY.HKEY_CURRENT_USER), subKey, 0, KEY_READ, HkeyRead)

                If RetCodeRead <> ERROR_SUCCESS Then
                    ' Set IP library mode to ABERS
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API SetStack with ABERS start")
                    SetStack(IF_ABERS)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API SetStack with ABERS end")
                Else
                    RegCloseKey(HkeyRead)
                    ' Set IP library mode to  BOARD
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API SetStack with IP_API start")
                    SetStack(IF_IP_API)
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API SetStack with IP_API end")
                End If

                'initialization of IpApi
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- InitTSCIP begin, Codec is " & ipSettings & " , IP Address is " & m_sIpAddress & ", EDN is " & strEdnIP)

                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API InitTSCIP start")
                ' hwnd is 0, and segmentSize starts at 0 and can be written back by the native
                ' side.
                cIpStack = InitTSCIP(THIRD_PARTY, CInt(Val(ipSettings)), m_sIpAddress, segmentSize, 0)
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API InitTSCIP end")

                If cIpStack <> ipApiError.Success Then
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "IP API InitTSCIP is KO")

                Else
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API InitTSCIP is Success")

                    ' set a timer to capture bdg String

                    If Not m_IpAPITimerProcHandle Is Nothing Then
                        m_IpAPITimerProcHandle.Unregister(Nothing)
                    End If

                    ' The 1000 ms timeout with executeOnlyOnce False makes the callback run after
                    ' each timeout with timedOut True, until the registration is unregistered.
                    m_IpAPITimerProcHandle = ThreadPool.RegisterWaitForSingleObject(m_IpAPITimerEvt, AddressOf IPAPITimerProc, Me, 1000, False)
                End If
                'End Labo IP
                '****************************************************************************************
            Else
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "StartIpApi - UASig.dll is not found!!!")
                cIpStack = ipApiError.ErrorLoadUaSig
            End If

            ' An Integer used as a condition is True when nonzero, so any failure code, including
            ' ErrorLoadUaSig, reaches this branch.
            If cIpStack Then
                ' FreeLibrary , if loaded
                If (m_Hlibrary) Then
                    FreeLibrary(m_Hlibrary)
                    m_Hlibrary = 0
                End If
                retCode = cIpStack
            End If


        Catch ex As Exception ' une exception a eu lieu


            If (m_Hlibrary) Then
                FreeLibrary(m_Hlibrary)
                m_Hlibrary = 0
            End If
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "StartIpApi exception occurs : " & ex.ToString)
            retCode = ipApiError.ErrorIpApiInternal


        End Try

        Return (retCode)


    End Function

    ''' <summary>
    ''' Looks up the type, report and detail texts for theErr in the ENGLISH_STRINGS section of
    ''' Cstasp.ini, logs them as one error block and shows a modal message box titled with the
    ''' line's login.
    ''' </summary>
    <ComVisible(False)> Public Function DisplayError(ByVal theErr As Integer) As Integer
        Dim theErrorIPID As String 'for error code and magnitude in hex
        Dim theErrorStr As String  ' for error detail
        Dim spError As String
        Dim theErrTyp As Integer
        Dim Idx As Integer
        Dim errStr As String
        Dim iniKey As String
        Dim ChunkOfString As String

        Try
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- DisplayError enter")
            theErrorStr = ""
            spError = ""
            theErrTyp = 1
            ' 200-character buffer, larger than the 50 used by TestingWave and IPAPITimerProc.
            ChunkOfString = Space(200)

            ' read error type
            theErrorIPID = Trim(Hex(theErr))
            iniKey = "ERRTYPE_" & theErrorIPID
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrStr = " & iniKey)

            ' A missing key returns the default "4", so the error type falls back to 4.
            Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "4", ChunkOfString, ChunkOfString.Length, "Cstasp.ini")

            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- nSize = " & CStr(Idx))
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ret = " & ChunkOfString)

            If Idx <> 0 Then
                ' INI text that is not numeric makes CInt throw; the catch then logs it and no
                ' message box is shown.
                theErrTyp = CInt(Trim(Mid(ChunkOfString, 1, Idx)))
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- theErrTyp = " & CStr(theErrTyp))

            End If
            ' read error report

            iniKey = "ERR_" & theErrorIPID
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrStr = " & iniKey)

            Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "N/A", ChunkOfString, ChunkOfString.Length, "Cstasp.ini")

            If Idx <> 0 Then
                spError = Trim(Mid(ChunkOfString, 1, Idx))
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrReport = " & spError)

            End If

            ' read error detail
            iniKey = "ERRLABEL_" & Trim(CStr(theErr))

            Idx = GetPrivateProfileString("ENGLISH_STRINGS", iniKey, "N/A", ChunkOfString, ChunkOfString.Length, "Cstasp.ini")

            If Idx <> 0 Then
                theErrorStr = Trim(Mid(ChunkOfString, 1, Idx))
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrDetail = " & theErrorStr)

            End If

            errStr = VB6.Format(theErr, "02###")
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "- ErrCode = " & errStr)


            ' Add Error dans error trace
            MyGLog.AddSeparator(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error information")

            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error type   : " & theErrTyp.ToString)
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error code   : " & errStr)
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "error detail : " & theErrorStr)
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Error report : " & spError)
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "Line         : " & m_Extension.UserLogin)

            MyGLog.AddSeparatorEnd(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method)

            System.Windows.Forms.MessageBox.Show(theErrorStr & vbCrLf & "  " & spError & " - 0x" & Hex(errStr) & "  (" & theErrTyp.ToString & ")", "Line " & m_Extension.UserLogin, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

        Catch ex As Exception ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "DisplayError exception occurs : " & ex.ToString)

        End Try

    End Function ' display error

    ' Lift the phone
    <ComVisible(False)> Public Function OffHookHandset(ByVal action As String) As Boolean
        ' On an IP line a connected call makes TestWave unnecessary and counts as success;
        ' otherwise TestWave(0) must return 0. On success the handset, if any, goes off hook and
        ' True is returned; a non-IP line returns True at once, and an exception returns False,
        ' the Boolean default.
        Dim ret As Integer
        Dim Idx As Integer
        Dim fResult As Boolean

        fResult = True

        Try

            If IsEdnIP Then

                ' Test if the phone has been lifted or not
                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API TestWave start")

                ' Calls are indexed from 1; setting Idx to Count ends the loop after the first
                ' connected call.
                For Idx = 1 To m_CallItems.Count
                    If m_CallItems(Idx).State = CallItem.aocCallStates.CallStateConnected Then
                        fResult = False
                        Idx = m_CallItems.Count
                    End If
                Next Idx

                If fResult Then
                    ret = TestWave(0)
                Else
                    ret = 0
                End If

                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "IP API TestWave end")
                If ret = 0 Then
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Method, "OffHookHandset - " & action & " TestWave is Success")
                    If Not MyHandset Is Nothing Then
                        m_MyHandset.OffHookHandset()
                    End If
                    Return True

                Else
                    MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "OffHookHandset - " & action & " TestWave is KO - ret : " & ret.ToString)
                    Return False
                End If
            Else

                MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "OffHookHandset - " & action & " with physical set")
                Return True

            End If


        Catch ex As Exception
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "OffHookHandset exception occurs : " & ex.ToString)
        End Try

    End Function

    ' Release the handset
    <ComVisible(False)> Public Function OnHookHandset() As Boolean
        ' Puts the handset on hook only on an IP line and only when no call in m_CallItems is
        ' connected; returns True whatever happens, including after a logged exception.
        Dim fResult As Boolean
        Dim Idx As Short 'short because of MAYL
        Dim bResult As Boolean = True
        Try
            If m_bEdnIp Then

                If Not MyHandset Is Nothing Then

                    fResult = True

                    For Idx = 1 To CShort(m_CallItems.Count)
                        If m_CallItems(Idx).State = CallItem.aocCallStates.CallStateConnected Then
                            fResult = False
                        End If
                    Next Idx

                    If fResult Then
                        m_MyHandset.OnHookHandset()
                    End If
                End If
            End If
        Catch ex As Exception
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "OnHookHandset exception occurs : " & ex.ToString)
        End Try
        Return bResult
    End Function

#Region "Handle abers server event"

    ''' <summary>
    ''' Answers the current call when it offers Answer or Reconnect and marks the answer as
    ''' handset-driven; with no calls, no current call, no such capability or an exception, the
    ''' handset is put back on hook and the flag cleared.
    ''' </summary>
    Private Sub m_MyHandset_HookOff() Handles m_MyHandset.HookOff

        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "Hook off")
        ' When offHooking handset
        Try

            If m_CallItems.Count > 0 Then
                ' Uses the collection's current entry, not the first call, so the action applies
                ' to whichever call is current.
                Dim cl As CallItem = m_CallItems(m_CallItems.CurrentCallEntryID)

                'Answer icon pressed time Answering call
                If Not cl Is Nothing Then
                    If (cl.Capabilities And CallItem.aocCallCapabilities.CallAnswer) <> 0 Then
                        m_bHooKbyHandset = True
                        cl.Answer()
                    ElseIf (cl.Capabilities And CallItem.aocCallCapabilities.CallReconnect) <> 0 Then
                        m_bHooKbyHandset = True
                        cl.Answer()
                    Else
                        m_MyHandset.OnHookHandset()
                        m_bHooKbyHandset = False
                    End If
                Else
                    m_MyHandset.OnHookHandset()
                    m_bHooKbyHandset = False

                End If
            Else

                m_MyHandset.OnHookHandset()
                m_bHooKbyHandset = False
            End If


        Catch ex As Exception
            m_MyHandset.OnHookHandset()
            m_bHooKbyHandset = False
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "m_MyHandset_HookOff exception occurs : " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the current call when it offers Clear. A current call without Clear returns with no
    ''' action, and so does a non-empty list with no current call. With no calls, or on an
    ''' exception, the handset is put back off hook and the flag set.
    ''' </summary>
    Private Sub m_MyHandset_HookOn() Handles m_MyHandset.HookOn


        MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "Hook on")


        Try
            If m_CallItems.Count > 0 Then
                Dim cl As CallItem = m_CallItems(m_CallItems.CurrentCallEntryID)

                If Not cl Is Nothing Then
                    If (cl.Capabilities And CallItem.aocCallCapabilities.CallClear) <> 0 Then
                        m_bHooKbyHandset = True
                        cl.Clear()
                    End If

                    Exit Sub

                End If
            Else
                m_MyHandset.OffHookHandset()
                m_bHooKbyHandset = True
            End If

        Catch ex As Exception

            m_MyHandset.OffHookHandset()
            m_bHooKbyHandset = True
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Method, "m_MyHandset_HookOn exception occurs : " & ex.ToString)
        End Try


    End Sub

#End Region

    ''' <summary>
    ''' The result is set to True first, so True is returned even when the forward to the handset
    ''' throws; the ringing state is forwarded only on an IP line with a handset present.
    ''' </summary>
    <ComVisible(False)> Public Function NotifyRingingState(ByVal incoming As Boolean) As Boolean
        NotifyRingingState = True
        Try
            If m_bEdnIp Then
                If Not MyHandset Is Nothing Then
                    m_MyHandset.NotifyRingingState(incoming)
                End If
            End If

        Catch ex As Exception
            ' une exception a eu lieu
            MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Unexpected, "NotifyRingingState exception occurs : " & ex.ToString)
        End Try

    End Function


End Class

' Exposes one phone line to COM clients. It holds the line's identity, forwarding, do-not-disturb
' and nomadic settings, sends user requests to the phone server through an XMLServices session,
' and turns that session's events back into COM events. Monitoring moves through the Idle,
' InProgress and Monitoring states. Monitor subscribes to phone events, the subscription handler
' marks the line as monitored, and MonitorStop or the session's stop event returns it to Idle and
' clears the cached forwarding state. Call events are matched against the CallItems collection by
' call reference, which creates, binds, routes to or removes items and their consultation calls.
' Forwarding changes go out through Forward and come back as static-state events, which update the
' stored forward addresses and raise PropertyChange only when a value differs.
Option Strict Off
Option Explicit On 

Imports System.Threading
Imports System.Web.Services.Protocols
Imports System.Web.Services
Imports System.Runtime.InteropServices
Imports ValtaZa.PhoneService
Imports System.Xml
Imports aocCommon
''' <summary>
''' The three constants named here give the class, its dispatch interface and its event interface
''' fixed COM identities. Clients built against them depend on these values staying the same.
''' </summary>
<ComClass(ExtensionItem.ClassId, ExtensionItem.InterfaceId, ExtensionItem.EventsId)> _
Public Class ExtensionItem
	''' <summary>
	''' These events are raised toward COM clients. PropertyChange carries the property that changed
	''' and a value whose meaning depends on that property. The value is a connection state, a
	''' forward number or text, a Boolean for voice-mail forwarding, the text "local" or a home
	''' number for nomadic mode, or 0 when the client must read the property itself.
	''' </summary>
	<DispId(4)> Public Event CustomPropertyChange(ByRef Name As String, ByRef value As Object)
    <DispId(1)> Public Event Monitoring(ByRef Ext As String)
    <DispId(2)> Public Event MonitoringStop(ByRef Ext As String)
	<DispId(3)> Public Event PropertyChange(ByRef _Property As ExtensionItem.aocExtensionProperties, ByRef value As Object)
	<DispId(43)> Public Event UnanswdCallNotif()
	''' <summary>
	''' This is the session to the phone server. It is declared WithEvents so the Handles clauses
	''' below receive its call, static-state, nomadic and monitoring events. Initialize creates it
	''' and Terminate sets it to Nothing. After that, the session property builds a new one, and
	''' assigning that new object to this field moves the handlers to it.
	''' </summary>
	Private WithEvents m_Session As XMLServices


	Public Const ClassId As String = "07791303-355B-447f-8708-410C21E19396"
	Public Const InterfaceId As String = "884BE606-8759-4805-9420-E98462AA3AEE"
	Public Const EventsId As String = "E5B752CE-BD06-4093-B476-FBD8170324DB"

	''' <summary>
	''' The IPAPI property creates this on first read, and Terminate closes and disposes it. Several
	''' paths test this field instead of the property so that they do not create a helper just to
	''' close it.
	''' </summary>
	Dim m_IpApi As IpApi

	''' <summary>
	''' These are bit flags combined with Or. Each capability takes its own bit, so a client tests a
	''' capability with And.
	''' </summary>
	Public Enum aocExtensionCapabilities
		CapsMonitor = &H1S
		CapsMonitorStop = &H2S
		CapsForwardCancel = &H4S
		CapsForwardUnconditionnal = &H8S
		CapsForwardOnBusy = &H10S
		CapsForwardAfterXSeconds = &H20S
		CapsDND = &H40S
		CapsExtend = &H80S
		CapsMultiCallMakeCall = &H100S
		CapsMultiCallPickup = &H200S
		CapsMultiCallTransfer = &H400S
		CapsMultiCallUnpark = &H800S
		CapsMultiCallConference = &H1000S
		CapsCallDeflect = &H2000S
		CapsCallDTMF = &H4000S
        CapsMediaControl = &H8000S
	End Enum

	''' <summary>
	''' These values name the property that a PropertyChange event refers to. The numbering starts
	''' at 0 and follows declaration order, so inserting a member would renumber every member after
	''' it for compiled clients.
	''' </summary>
	Public Enum aocExtensionProperties
		PropAddress
		PropDND
		PropForwardMode
		PropForwardAddress
		PropUncondForward
		PropOnBusyForward
		PropOnDelayForward
		PropConnectionState
		PropNomadic
		PropOnTextForward
		PropVoiceMailForward
	End Enum

	Private Enum aocInternalExtensionProperties
        PropIntAddress
        PropIntDND
        PropIntForwardMode
        PropIntForwardAddress
        PropIntCallCapabilities
        PropIntConnectionState
        PropIntMsgWait
	End Enum

	''' <summary>
	''' These are the states reported by ConnectionState. The class itself only ever stores
	''' StateInService or StateOutOfService.
	''' </summary>
	Public Enum aocExtensionStates
		StateInService = &H1S
		StateOutOfService = &H2S
		StateMaintenance = &H4S
	End Enum

	''' <summary>
	''' Forward accepts these values through its Integer ForwardMode parameter and casts them back
	''' to this enum. A value with no Case in Forward, Nomadic included, sends nothing to the
	''' server, but PropertyChange is still raised.
	''' </summary>
	Private Enum aocForwardModes
		ForwardCancel = &H0S
		ForwardUnconditionnal = &H1S
		ForwardOnBusy = &H10S
        ForwardAfterXSeconds = &H100000
        Nomadic = 256
		Text = &H1000000
	End Enum

	''' <summary>
	''' These are the target kinds for Forward's optional FwdType. Only the unconditional case
	''' passes FwdType on, by numeric value, to the server's target type. The other cases choose the
	''' target type themselves.
	''' </summary>
	Enum aocForwardTargetType
		None = 0
		Number = 1
		VoiceMail = 2
		TextMessage = 4
	End Enum

	Public Enum aocMonitorModes
		DiallerInSysTray
		Client_DiallerInSysTray
		Client_DiallerNotInSysTray
	End Enum

	Public Enum aocExtensionTranslateOptions
		TranslateOptionCARDOVERRIDE = &H1S
		TranslateOptionFORCELD = &H8S
		TranslateOptionFORCELOCAL = &H4S
	End Enum

	Public Enum aocSpecificExtensionCapabilities
		CapsSpecificRecordOnLine = 1
		CapsSpecificNomadic = 2
	End Enum

	'local variable(s) to hold property value(s)
    'Mandatory properties of the extension
    Private mvarAddress As String
	Private mvarLineName As String
	Private mvarEntryID As String
	'local variable(s) to hold property value(s)
	Private mvarAttachments As Attachments
	''' <summary>
	''' The state is Idle until Monitor is called, InProgress while the subscription request is
	''' pending, and Monitoring once the session reports the subscription. Monitor acts only from
	''' Idle, and OnMonitoringStop returns the state to Idle.
	''' </summary>
	Private Enum MonitoringState
		Idle
		InProgress
		Monitoring
	End Enum

	Private mvarStateMonitoring As MonitoringState
	''' <summary>
	''' This flag skips IPSetInit on the first subscription that finds the IP helper created. Later
	''' subscriptions, such as one after a stop, reinitialize the helper.
	''' </summary>
	Private bFirstInit As Boolean = True
    'end of Mandatory properties of the extension

    'local variable(s) to hold the defined TAPI Switch section
    Private mvarSwitchInfo As String
	''' <summary>
	''' Setting the switch host pushes it straight into the current session and logs it. The stored
	''' copy is what the session property uses when it has to rebuild a session.
	''' </summary>
	<DispId(5)> Public Property SwitchInfo() As String
		Get
			SwitchInfo = mvarSwitchInfo
		End Get
		Set(ByVal value As String)
			mvarSwitchInfo = value
			m_Session.Hostname = mvarSwitchInfo
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Hostname change: " & m_Session.Hostname)
        End Set
	End Property
	Private mvarSwitchPort As String
	''' <summary>
	''' Like SwitchInfo, each switch setting is stored here and copied into the live session at
	''' once. ComVisible(False) keeps these settings off the COM interface, so only .NET callers can
	''' set them.
	''' </summary>
	<ComVisible(False)> Public Property SwitchPort() As String
		Get
			SwitchPort = mvarSwitchPort
		End Get
		Set(ByVal value As String)
			mvarSwitchPort = value
			m_Session.Port = mvarSwitchPort
			Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Port change: " & m_Session.Port)
		End Set
	End Property
	Private mvarSwitchPortType As Integer
	<ComVisible(False)> Public Property SwitchPortType() As Integer
		Get
			SwitchPortType = mvarSwitchPortType
		End Get
		Set(ByVal value As Integer)
			mvarSwitchPortType = value
			m_Session.PortType = mvarSwitchPortType
			Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Port Type change: " & m_Session.PortType.ToString)
		End Set
	End Property
	Private mvarSwitchEvtPort As String
	<ComVisible(False)> Public Property SwitchEvtPort() As String
		Get
			SwitchEvtPort = mvarSwitchEvtPort
		End Get
		Set(ByVal value As String)
			mvarSwitchEvtPort = value
			m_Session.EvtPort = mvarSwitchEvtPort
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Evt Port change: " & m_Session.EvtPort)
		End Set
	End Property
	Private mvarSwitchEvtPortType As Integer
	<ComVisible(False)> Public Property SwitchEvtPortType() As Integer
		Get
			SwitchEvtPortType = mvarSwitchEvtPortType
		End Get
		Set(ByVal value As Integer)
			mvarSwitchEvtPortType = value
			m_Session.EvtPortType = mvarSwitchEvtPortType
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Evt Port Type change: " & m_Session.EvtPortType.ToString)
		End Set
	End Property
	''' <summary>
	''' The dialing-location values are read from TapiSingleton on every access. They are not cached
	''' in this instance.
	''' </summary>
	<DispId(6)> Public ReadOnly Property CountryCode() As String
		Get
			CountryCode = TapiSingleton.CountryCode
		End Get
	End Property
	<DispId(7)> Public ReadOnly Property AreaCode() As String
		Get
			AreaCode = TapiSingleton.AreaCode
		End Get
	End Property
	<DispId(8)> Public ReadOnly Property OutsideAccess() As String
		Get
			OutsideAccess = TapiSingleton.OutsideAccess
		End Get
	End Property
	<DispId(9)> Public ReadOnly Property LongDistanceAccess() As String
		Get
			LongDistanceAccess = TapiSingleton.LongDistanceAccess
		End Get
	End Property
	<DispId(45)> Public ReadOnly Property InterAreaPrefix() As String
		Get
			InterAreaPrefix = TapiSingleton.InterAreaPrefix
		End Get
	End Property
	' Specific Telecoms capabilities
	Private mvarSpecificCapabilities As Integer
	''' <summary>
	''' The value is stored exactly as the caller sets it. ReinitStaticState clears it to 0 when
	''' monitoring stops.
	''' </summary>
	<DispId(10)> Public Property SpecificCapabilities() As Integer
		Get
			SpecificCapabilities = mvarSpecificCapabilities
		End Get
		Set(Value As Integer)
			mvarSpecificCapabilities = Value
		End Set
	End Property

	' Translation services
	Private mvarTranslateOption As Short
    ''' <summary>
    ''' TranslateNumber reuses this one Address for every translation. Each call overwrites its
    ''' number, so a result must be read before the next translation starts.
    ''' </summary>
    Private m_ToBeTranslateAddress As Address
	<DispId(11)> Public Property TranslateOption() As Short
		Get
			TranslateOption = mvarTranslateOption
		End Get
		Set(Value As Short)
			mvarTranslateOption = Value
		End Set
	End Property

	''' <summary>
	''' Fills both forms of vAddress from TranslateNumber. When the Address object gives no
	''' canonical or dialable form, that form receives the raw input instead. The method returns
	''' TranslateNumber's result.
	''' </summary>
	<DispId(12)> Public Function TranslateAddress(ByRef strToDial As String, ByRef vAddress As Address) As Boolean
        Dim CanonicalNumber As String = String.Empty
        Dim DialableNumber As String = String.Empty
		Dim fResults As Boolean

        fResults = TranslateNumber(strToDial, DialableNumber, CanonicalNumber, mvarTranslateOption)

        vAddress.DialableNumber = DialableNumber
        vAddress.CanonicalNumber = CanonicalNumber

        Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "TranslateAddress result: " & vAddress.ToString())
		TranslateAddress = fResults
    End Function

    'Return False if the translated number cannot be placed from the extension
    Private Function TranslateNumber(ByRef strToDial As String, ByRef DialableNumber As String, ByRef CanonicalNumber As String, ByVal iTranslateOption As Long) As Boolean
        ' Assigning Number with the API origin is what sets the canonical and dialable forms read
        ' just below. Each form falls back to the raw text when it is empty. Example: if "123"
        ' yields no dialable form, DialableNumber comes back as "123".
        m_ToBeTranslateAddress.Number(ValtaZa.Address.lanralinAddressCallOrigin.OriginApi) = strToDial

        If m_ToBeTranslateAddress.CanonicalNumber.Length <> 0 Then
            CanonicalNumber = m_ToBeTranslateAddress.CanonicalNumber
        Else
            CanonicalNumber = strToDial
        End If

        If m_ToBeTranslateAddress.DialableNumber.Length <> 0 Then
            DialableNumber = m_ToBeTranslateAddress.DialableNumber
        Else
            DialableNumber = strToDial
        End If

        Return True
    End Function

    ' Voicemail services
    Private mvarVMCount As Short = 0
	<DispId(13)> Public ReadOnly Property VMCount() As Short
		Get
			VMCount = mvarVMCount
		End Get
	End Property

	Private mvarVMNumber As String
	''' <summary>
	''' Reading OxoUserProfile may call the server. The number is copied from the profile only while
	''' the cached value is empty, so once a number is read it is kept.
	''' </summary>
	<DispId(14)> Public ReadOnly Property VMNumber() As String
		Get
			' The Voicemail system may not yet be ready to give the Voicemail number.
			' It may take some time before we are able to read it.
			If mvarVMNumber Is Nothing OrElse mvarVMNumber.Length = 0 Then
                If Not OxoUserProfile Is Nothing Then mvarVMNumber = OxoUserProfile.vmailNumber
            End If
			VMNumber = mvarVMNumber
		End Get
	End Property

	<DispId(15)> Public Function VMConnect(ByVal Pwd As String) As CallItem
		Dim oCallItem As CallItem = Nothing
		If mvarStateMonitoring = MonitoringState.Monitoring Then
			If Len(VMNumber) <> 0 And mvarCallItems.Count = 0 Then
				If Not mvarCallItems Is Nothing Then
					' TAPI v1 Connects do not allow directly connecting via Voicemail number
					' Different to awaiting this box is too different for workaround
				End If
			End If
		End If
		VMConnect = oCallItem
	End Function

	' Messages and recordings services
	Private m_MessagesManager As MessagesManager 'local copy
    ''' <summary>
    ''' This flag is set when a private-phone nomadic event arrives. A local-mode event is reported
    ''' only after that, so a local state seen first raises nothing.
    ''' </summary>
    Private m_IsNomad As Boolean = False
	''' <summary>
	''' The value is 0 while the line is not monitored and 1 once the subscription is confirmed.
	''' MonitorReport exposes it.
	''' </summary>
	Private mvarMonitorReport As Integer = 0
	''' <summary>
	''' This flag is True only between MonitorStop and the OnMonitoringStop run it triggers. It
	''' tells that handler to log out, which a stop coming from the server does not do.
	''' </summary>
	Private m_bMonitoringStopRequested As Boolean

	''' <summary>
	''' The manager is created on first read and tied to this line and to the session object current
	''' at that moment. A session rebuilt later is not passed to a manager that already exists.
	''' </summary>
	<DispId(16)> Public ReadOnly Property MessagesManager() As MessagesManager
		Get
			If m_MessagesManager Is Nothing Then
				m_MessagesManager = New MessagesManager
                m_MessagesManager.Attachment.Parent = Me
                m_MessagesManager.Session = session
			End If

			MessagesManager = m_MessagesManager
		End Get
	End Property

	''' <summary>
	''' The collection is created empty on first read. A client may replace it, including with
	''' Nothing, and the next read then creates a fresh one.
	''' </summary>
	<DispId(4)> Public Property Attachments() As Attachments
		Get
			If mvarAttachments Is Nothing Then
				mvarAttachments = New Attachments
			End If
			Attachments = mvarAttachments
		End Get
		Set(ByVal value As Attachments)
			mvarAttachments = value
		End Set
	End Property

	Private mvarCallItems As CallItems

	''' <summary>
	''' Initialize already creates m_Session, so this branch only runs after Terminate. It rebuilds
	''' the session from the stored switch settings and credentials. UserLogin and UserPassword
	''' write through this property, so setting them after Terminate also recreates a session.
	''' </summary>
	<ComVisible(False)> Public ReadOnly Property session() As XMLServices
		Get
			If m_Session Is Nothing Then
				m_Session = New XMLServices
				m_Session.Hostname = SwitchInfo
                m_Session.Port = SwitchPort
                m_Session.PortType = SwitchPortType
                m_Session.EvtPort = SwitchEvtPort
                m_Session.EvtPortType = SwitchEvtPortType

				m_Session.UserLogin = UserLogin
				m_Session.Password = UserPassword
			End If
			session = m_Session
		End Get
	End Property

    ''' <summary>
    ''' Returns an empty string when no session object exists. Methods further down treat an empty
    ''' SessionID as not logged in and call Login before using the session.
    ''' </summary>
    <DispId(44)> Public ReadOnly Property SessionID() As String
        Get
            If Not (m_Session Is Nothing) Then
                SessionID = m_Session.SessionID
            Else
                SessionID = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' Drops the session, the calls and the address objects. The IP helper is closed and disposed
    ''' only if it was created, and the check reads the field so the IPAPI property does not build a
    ''' helper just to dispose it.
    ''' </summary>
    Public Sub Terminate()
        mvarAttachments = Nothing
        m_Session = Nothing
        mvarCallItems = Nothing

        ' Added for XP SP2 Loop Back Adapter issues
        ' -----------------------------------------
        m_ToBeTranslateAddress = Nothing
        m_ForwardAddress = Nothing

        If Not (m_IpApi Is Nothing) Then
            IPAPI.IPSetClose()
            IPAPI.Dispose()
            m_IpApi = Nothing
        End If
    End Sub

    Private m_CallCapabilities As Integer
    Private m_Capabilities As aocExtensionCapabilities
    ''' <summary>
    ''' This keyed VB Collection backs SetCustomProperty and GetCustomProperty. Its string keys
    ''' compare without regard to case.
    ''' </summary>
    Private CustomProperties As New Collection

    Private m_bDND As Boolean
    ''' <summary>
    ''' Holds the name and number of the latest forward target reported by a static-state event. The
    ''' per-type forward addresses are filled from it with Assign.
    ''' </summary>
    Private m_ForwardAddress As Address
    Private mvarOnBusyForward As Address
    Private mvarUncondForward As Address
    Private mvarTextForward As String
    Private mvarOnDelayForward As Address
    Private m_ForwardToVoiceMail As Boolean
    ''' <summary>
    ''' This is the delay, in seconds, for forwarding on no answer. OnDelayForward multiplies it by
    ''' 1000 for Forward, which divides by 1000 again, and static-state events store the server's
    ''' duration here.
    ''' </summary>
    Private mvarFwdDelay As Short

    Private m_login As String
    Private m_password As String
    Private m_OxoUserProfile As OxoService.OXOuserProfile
    ''' <summary>
    ''' When this is False, OnPhoneSubscription declares the line in service as soon as the
    ''' subscription succeeds. When it is True, the line waits for OnPhoneStaticState2 to report the
    ''' real service state.
    ''' </summary>
    Private m_bExpectServiceStateNotification As Boolean
    '-------------------------------------------
    'Internal  declarations
    '-------------------------------------------

    Private m_ConnectionState As aocExtensionStates = aocExtensionStates.StateOutOfService

    ''' <summary>
    ''' COM clients create the object through this parameterless constructor, so all setup is done
    ''' in Initialize.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem instance creation")
        Call Initialize()
    End Sub

    ''' <summary>
    ''' The three forward addresses, the translate address and the forward address are created here.
    ''' Later code can then call CanonicalNumber, Assign and Empty on them without null checks.
    ''' CallItems and Attachments stay Nothing until they are first read.
    ''' </summary>
    Private Sub Initialize()
        mvarStateMonitoring = MonitoringState.Idle
        mvarCallItems = Nothing
        m_Session = New XMLServices
        mvarAttachments = Nothing
        mvarOnDelayForward = New Address
        mvarOnBusyForward = New Address
        mvarUncondForward = New Address
        mvarTextForward = ""
        m_ToBeTranslateAddress = New Address
        m_ForwardAddress = New Address
        m_bExpectServiceStateNotification = False
    End Sub
    ''' <summary>
    ''' The helper is built on first read with this line as its owner. After Terminate disposes it,
    ''' the next read builds a new one.
    ''' </summary>
    <DispId(43)> ReadOnly Property IPAPI() As IpApi
        Get
            If m_IpApi Is Nothing Then
                m_IpApi = New IpApi(Me)
            End If
            IPAPI = m_IpApi
        End Get
    End Property
    ''' <summary>
    ''' Falls back to LineName while no address is set, and Len treats Nothing as 0, so an unset
    ''' address also falls back. OnUserInformation later sets it from the server's current line
    ''' number.
    ''' </summary>
    <DispId(1)> Public Property Address() As String
        Get
            If Len(mvarAddress) = 0 Then
                Address = mvarLineName
            Else
                Address = mvarAddress
            End If
        End Get
        Set(ByVal value As String)
            mvarAddress = value
        End Set
    End Property
    <DispId(2)> Public Property LineName() As String
        Get
            LineName = mvarLineName
        End Get
        Set(ByVal value As String)
            mvarLineName = value
        End Set
    End Property
    <DispId(3)> Public Property EntryID() As String
        Get
            EntryID = mvarEntryID
        End Get
        Set(ByVal value As String)
            mvarEntryID = value
        End Set
    End Property
    ''' <summary>
    ''' The collection is created on first read, and the EntryID current at that moment is copied
    ''' into it. A later EntryID change does not reach a collection that already exists.
    ''' </summary>
    <DispId(20)> ReadOnly Property CallItems() As CallItems
        Get
            If mvarCallItems Is Nothing Then
                mvarCallItems = New CallItems
                mvarCallItems.ExtensionEntryID = mvarEntryID
                mvarCallItems.Attachment.Parent = Me
            End If
            CallItems = mvarCallItems
        End Get
    End Property
    <DispId(21)> ReadOnly Property ConnectionState() As aocExtensionStates
        Get
            ConnectionState = m_ConnectionState
        End Get
    End Property
    ''' <summary>
    ''' Each read ORs a fixed set of six capabilities into the stored mask, so the result holds at
    ''' least those bits even right after ReinitStaticState cleared it. Example: a cleared mask
    ''' reads back as &amp;H40 Or &amp;H4 Or &amp;H8 Or &amp;H10 Or &amp;H2000 Or &amp;H4000, which
    ''' is &amp;H605C (24668).
    ''' </summary>
    <DispId(22)> ReadOnly Property Capabilities() As aocExtensionCapabilities
        Get
            m_Capabilities = m_Capabilities Or aocExtensionCapabilities.CapsDND Or aocExtensionCapabilities.CapsForwardCancel Or aocExtensionCapabilities.CapsForwardUnconditionnal Or aocExtensionCapabilities.CapsForwardOnBusy Or aocExtensionCapabilities.CapsCallDeflect Or aocExtensionCapabilities.CapsCallDTMF
            Capabilities = m_Capabilities
        End Get
    End Property
    <DispId(23)> Public Property CallCapabilities() As Integer
        Get
            m_CallCapabilities = -1
            CallCapabilities = m_CallCapabilities
        End Get
        Set(ByVal Value As Integer)
            m_CallCapabilities = Value
        End Set
    End Property
    ''' <summary>
    ''' Only PropConnectionState with StateInService or StateOutOfService changes anything. Any
    ''' other property or value leaves the state as it is and raises nothing. The event fires only
    ''' on a transition and carries the new state, not the value passed in. Example: Monitor passes
    ''' StateOutOfService while the line is already out of service, so nothing is raised.
    ''' OnPhoneSubscription then passes StateInService, and PropertyChange fires once.
    ''' </summary>
    <DispId(24)> Public Function DoPropertyChangeEvent(ByRef _Property As aocExtensionProperties, ByRef value As Object) As Object
        Dim OldState As aocExtensionStates = m_ConnectionState
        '*******************************************************************************************
        'Try to catch the service state to know if under full control of the phone power
        'We do not know now if we will get full support of the phone power:
        'Only related xml message will tell us that we have got the full support of the phone power
        '*******************************************************************************************
        If (_Property = aocExtensionProperties.PropConnectionState) And (value = aocExtensionStates.StateInService) Then
            m_ConnectionState = aocExtensionStates.StateInService
        ElseIf (_Property = aocExtensionProperties.PropConnectionState) And (value = aocExtensionStates.StateOutOfService) Then
            m_ConnectionState = aocExtensionStates.StateOutOfService
        End If
        If OldState <> m_ConnectionState Then
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & _Property.ToString & " - Connection State " & m_ConnectionState.ToString)
            RaiseEvent PropertyChange(_Property, m_ConnectionState)
        End If
    End Function
    ''' <summary>
    ''' A missing key makes the Collection throw on read, and the first two Catch blocks turn that
    ''' into an add. An existing key is replaced only when the value differs. Every successful path
    ''' raises CustomPropertyChange, even when the value is unchanged. Any other exception is
    ''' logged, and the method returns False without raising the event.
    ''' </summary>
    <DispId(25)> Public Function SetCustomProperty(ByRef Name As String, ByRef value As Object) As Boolean
        Dim tmpObject As Object
        SetCustomProperty = False

        Try
            tmpObject = CustomProperties.Item(Name)
            ' A VB Collection item cannot be reassigned by key, so an existing entry is changed by
            ' removing it and adding it again under the same name.
            If CustomProperties.Item(Name) <> value Then
                'Already a property with this name
                'Destroy the previous property
                CustomProperties.Remove(Name)
                'Create again the property with the new value
                CustomProperties.Add(value, Name)
            End If
            SetCustomProperty = True
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem Raise Event CustomPropertyChange: " + (Name.ToString & "=") & (value))
            RaiseEvent CustomPropertyChange(Name, value)
        Catch e As System.ArgumentException
            CustomProperties.Add(value, Name)
            SetCustomProperty = True
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem Raise Event CustomPropertyChange (New): " + (Name.ToString & "=") & (value))
            RaiseEvent CustomPropertyChange(Name, value)
        Catch e As System.IndexOutOfRangeException
            CustomProperties.Add(value, Name)
            SetCustomProperty = True
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem Raise Event CustomPropertyChange (New): " + (Name.ToString & "=") & (value))
            RaiseEvent CustomPropertyChange(Name, value)
        Catch e As Exception
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, e.ToString)
        Finally
            tmpObject = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing after logging when the name is not found. Any other failure is logged as an
    ''' error and also returns Nothing.
    ''' </summary>
    <DispId(26)> Public Function GetCustomProperty(ByRef Name As Object) As Object
        GetCustomProperty = Nothing
        Try
            GetCustomProperty = CustomProperties.Item(Name)
        Catch e As System.ArgumentException
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem GetCustomProperty: " + Name.ToString + " doesn't exist.")
        Catch e As System.IndexOutOfRangeException
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem GetCustomProperty: " + Name.ToString + " doesn't exist.")
        Catch e As Exception
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, _
                                 e.ToString & " : attempting to get an Item in a collection")
        End Try
    End Function

    'MUST ITEMS
    <DispId(27)> Public Sub Forward(ByVal ForwardMode As Integer, ByVal ForwardAddress As String, ByVal Delay As Integer, Optional ByVal FwdType As aocForwardTargetType = aocForwardTargetType.Number)
        ' Builds one AlcForwardState and sends it through the session. Each mode replaces the
        ' previous forward state, because the static state reports only one. The address is first
        ' translated to its dialable form, falling back to the raw text, except for Text, where
        ' the text goes out unchanged. Errors, login failure included, are only logged.
        ' PropertyChange for PropForwardMode, with value 0, follows every call that does not
        ' throw. The stored forward values are updated later by OnPhoneStaticState.
        Dim Address As Address
        Dim TmpAddress As String

        Try
            ' Translate address provided
            Address = New Address
            If ForwardMode <> aocForwardModes.Text Then
                Address.Number(ValtaZa.Address.lanralinAddressCallOrigin.OriginApi) = ForwardAddress

                If Address.DialableNumber.Length <> 0 Then
                    TmpAddress = Address.DialableNumber
                Else
                    TmpAddress = ForwardAddress
                End If
            End If

            ' Logs in lazily, because an empty SessionID means no session has been opened yet.
            If m_Session.SessionID.Length = 0 Then
                m_Session.Login()
            End If
            Select Case CType(ForwardMode, aocForwardModes)

                ' Cancelling also clears the voice-mail flag and switches do-not-disturb off, so a
                ' cancel resets both services together.
                Case aocForwardModes.ForwardCancel
                    Dim FwdStatePhone As New AlcForwardState
                    FwdStatePhone.sessionId = Nothing
                    FwdStatePhone.type = AlcForwardType.NO_FORWARD
                    FwdStatePhone.targetNumber = ""
                    FwdStatePhone.duration = 0
                    FwdStatePhone.firstName = ""
                    FwdStatePhone.name = ""
                    FwdStatePhone.targetType = AlcForwardTargetType.NONE
                    ForwardToVoiceMail = False
                    m_Session.setForwardState(FwdStatePhone)
                    m_Session.setDoNotDisturbState(False)

                Case aocForwardModes.ForwardUnconditionnal
                    Dim FwdStatePhone As New AlcForwardState
                    FwdStatePhone.sessionId = Nothing
                    FwdStatePhone.type = AlcForwardType.IMMEDIATE
                    FwdStatePhone.targetNumber = TmpAddress
                    FwdStatePhone.duration = 0
                    FwdStatePhone.firstName = ""
                    FwdStatePhone.name = ""
                    ' When ForwardToVoiceMail is set, the number is blanked and the target becomes
                    ' voice mail, so the translated address is not used. Otherwise FwdType goes to
                    ' the server's target type by its numeric value.
                    If ForwardToVoiceMail = True Then
                        FwdStatePhone.targetType = AlcForwardTargetType.VOICE_MAIL
                        FwdStatePhone.targetNumber = ""
                    Else
                        FwdStatePhone.targetType = FwdType
                    End If
                    m_Session.setForwardState(FwdStatePhone)

                Case aocForwardModes.ForwardAfterXSeconds
                    Dim FwdStatePhone As New AlcForwardState
                    FwdStatePhone.sessionId = Nothing
                    FwdStatePhone.type = AlcForwardType.ON_NO_ANSWER
                    FwdStatePhone.targetNumber = TmpAddress
                    ' The delay arrives in milliseconds and the server takes seconds. CInt rounds
                    ' halves to even, so 30000 gives 30 and 2500 gives 2.
                    FwdStatePhone.duration = CInt(Delay / 1000)
                    FwdStatePhone.firstName = ""
                    FwdStatePhone.name = ""

                    If ForwardToVoiceMail = True Then
                        FwdStatePhone.targetType = AlcForwardTargetType.VOICE_MAIL
                        FwdStatePhone.targetNumber = ""
                    Else
                        FwdStatePhone.targetType = AlcForwardTargetType.NUMBER
                    End If
                    m_Session.setForwardState(FwdStatePhone)

                Case aocForwardModes.ForwardOnBusy
                    Dim FwdStatePhone As New AlcForwardState
                    FwdStatePhone.sessionId = Nothing
                    FwdStatePhone.type = AlcForwardType.ON_BUSY
                    FwdStatePhone.targetNumber = TmpAddress
                    FwdStatePhone.duration = 0
                    FwdStatePhone.firstName = ""
                    FwdStatePhone.name = ""

                    If ForwardToVoiceMail = True Then
                        FwdStatePhone.targetType = AlcForwardTargetType.VOICE_MAIL
                        FwdStatePhone.targetNumber = ""
                    Else
                        FwdStatePhone.targetType = AlcForwardTargetType.NUMBER
                    End If
                    m_Session.setForwardState(FwdStatePhone)

                ' The text is sent as the target number without translation, and the voice-mail
                ' flag is cleared. TmpAddress is not set for this mode and is never read here.
                Case aocForwardModes.Text
                    Dim FwdStatePhone As New AlcForwardState
                    FwdStatePhone.sessionId = Nothing
                    FwdStatePhone.type = AlcForwardType.IMMEDIATE
                    FwdStatePhone.targetNumber = ForwardAddress
                    FwdStatePhone.duration = 0
                    FwdStatePhone.firstName = ""
                    FwdStatePhone.name = ""
                    FwdStatePhone.targetType = AlcForwardTargetType.TEXT_MESSAGE
                    ForwardToVoiceMail = False
                    m_Session.setForwardState(FwdStatePhone)

            End Select

            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, _
                "Raise Event PropertyChange: " & aocExtensionProperties.PropForwardMode.ToString & " Mode: " & CType(ForwardMode, aocForwardModes).ToString)
            RaiseEvent PropertyChange(aocExtensionProperties.PropForwardMode, 0)
        Catch e As Exception
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, _
            "Forward exception occur: " & e.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The getter reports the last state the server sent, not the value just set. The setter only
    ''' asks the server, and m_bDND changes when OnPhoneStaticState sees the new state. Reading
    ''' session here recreates a session after Terminate, so the Nothing test always passes.
    ''' </summary>
    <DispId(28)> Public Property DND() As Boolean
        Get
            DND = m_bDND
        End Get
        Set(ByVal value As Boolean)
            Try
                If Not session Is Nothing Then
                    If m_Session.SessionID.Length = 0 Then
                        m_Session.Login()
                    End If
                    m_Session.setDoNotDisturbState(value)
                End If
            Catch e As Exception
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, "Set DND exception occur: " & e.ToString)
            End Try
        End Set
    End Property
    <DispId(29)> Public Property ForwardAddress() As Address
        Get
            ForwardAddress = m_ForwardAddress
        End Get
        Set(ByVal value As Address)
            m_ForwardAddress = value
        End Set
    End Property
    ''' <summary>
    ''' A non-empty value forwards busy calls to that number, and an empty one cancels all
    ''' forwarding, which also switches DND off. The getter reflects what the server last reported,
    ''' not the value just set.
    ''' </summary>
    <DispId(30)> Public Property OnBusyForward() As String
        Get
            OnBusyForward = mvarOnBusyForward.CanonicalNumber
        End Get
        Set(ByVal value As String)
            If Len(value) Then
                Call Forward(aocForwardModes.ForwardOnBusy, value, 0, aocForwardTargetType.Number)
            Else
                Call Forward(aocForwardModes.ForwardCancel, "", 0, aocForwardTargetType.Number)
                Call SaveDelayForward(value)
            End If

        End Set
    End Property
    ''' <summary>
    ''' A non-empty value forwards every call at once, and an empty one cancels all forwarding. The
    ''' getter returns the canonical number from the latest static-state event.
    ''' </summary>
    <DispId(31)> Public Property UncondForward() As String
        Get
            UncondForward = mvarUncondForward.CanonicalNumber
        End Get
        Set(ByVal value As String)
            If Len(value) Then
                Call Forward(aocForwardModes.ForwardUnconditionnal, value, 0, aocForwardTargetType.Number)
            Else
                Call Forward(aocForwardModes.ForwardCancel, "", 0, aocForwardTargetType.Number)
            End If
            Call SaveDelayForward(value)

        End Set
    End Property
    ''' <summary>
    ''' Unlike the number forwards, the text is stored locally at once. The next static-state event
    ''' overwrites it with what the server reports.
    ''' </summary>
    <DispId(32)> Public Property OnTextForward() As String
        Get
            OnTextForward = mvarTextForward
        End Get
        Set(ByVal value As String)
            If Len(value) Then
                Call Forward(aocForwardModes.Text, value, 0, aocForwardTargetType.Number)
            Else
                Call Forward(aocForwardModes.ForwardCancel, "", 0, aocForwardTargetType.Number)
            End If
            'Save value
            mvarTextForward = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the delay set earlier through FwdDelay, so FwdDelay has to be set first. Example:
    ''' FwdDelay 20 sends 20000 ms, which Forward turns back into 20 seconds. Afterwards
    ''' SaveDelayForward stores the value and the delay, or deletes both when the value is empty.
    ''' </summary>
    <DispId(33)> Public Property OnDelayForward() As String
        Get
            OnDelayForward = mvarOnDelayForward.CanonicalNumber
        End Get
        Set(ByVal value As String)
            If Len(value) Then
                Call Forward(aocForwardModes.ForwardAfterXSeconds, value, mvarFwdDelay * 1000, aocForwardTargetType.Number)
            Else
                Call Forward(aocForwardModes.ForwardCancel, "", 0, aocForwardTargetType.Number)
            End If
            Call SaveDelayForward(value)
        End Set
    End Property
    ''' <summary>
    ''' Forward reads this flag to choose a voice-mail target. Static-state events also set it from
    ''' the server's report.
    ''' </summary>
    <DispId(34)> Public Property ForwardToVoiceMail() As Boolean
        Get
            ForwardToVoiceMail = m_ForwardToVoiceMail
        End Get
        Set(ByVal Value As Boolean)
            m_ForwardToVoiceMail = Value
        End Set
    End Property
    <DispId(35)> Public Property FwdDelay() As Short
        Get
            'PBase migration: this should used for forward after x seconds
            FwdDelay = mvarFwdDelay
        End Get
        Set(ByVal Value As Short)
            mvarFwdDelay = Value
        End Set
    End Property
    ''' <summary>
    ''' Settings are written under a section named after the short line name. The section sits
    ''' within the company name taken from this assembly's file version info and a fixed application
    ''' path. An empty value deletes both entries instead of saving them.
    ''' </summary>
    Private Sub SaveDelayForward(ByRef ToSet As String)
        Dim objSettings As aocutils.CRegSettings
        objSettings = New aocutils.CRegSettings
        objSettings.Company = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).CompanyName
        objSettings.AppName = "4902\ValtaZa\Settings"
        'when the end users changes the forward on no answer time, only the FwdDelay is saved
        'if there is no forward on no answer, a registery failure occurs when trying to save
        'the forward on no answer time
        If ToSet.Length <> 0 Then
            objSettings.SaveSetting(LineNameShort(mvarLineName), "OnDelayForward", ToSet)
            objSettings.SaveSetting(LineNameShort(mvarLineName), "FwdDelay", mvarFwdDelay.ToString)
        Else
            objSettings.DeleteSetting(LineNameShort(mvarLineName), "OnDelayForward")
            objSettings.DeleteSetting(LineNameShort(mvarLineName), "FwdDelay")
        End If
    End Sub
    <DispId(36)> Public Sub UnPark(ByVal DialableAddress As String)

    End Sub
    ''' <summary>
    ''' A non-empty address picks up that specific call using the current session ID, and an empty
    ''' one does a group pickup. Under Option Strict Off, any non-zero Length counts as True. A
    ''' Nothing address throws, and that error is only logged.
    ''' </summary>
    <DispId(37)> Public Sub Pickup(ByVal DialableAddress As String)
        Try
            Dim rc As AlcStatus
            'pickup a specific call
            If DialableAddress.Length Then
                Dim objpickupCall As New PickupCall
                objpickupCall.number = DialableAddress
                objpickupCall.sessionId = m_Session.SessionID
                rc = m_Session.pickupCall(objpickupCall)
            Else 'group pickup
                rc = m_Session.groupPickup()
            End If
        Catch e As Exception
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, "Pickup exception occur: " & e.ToString)
        End Try


    End Sub
    '*******************************************************************************************
    'Tools: LineNameShort function
    '*******************************************************************************************
    <DispId(38)> Public Function LineNameShort(ByRef sLineName As String) As String
        Dim iPos As Short
        Dim sLineNameTemp As String

        sLineNameTemp = sLineName
        iPos = InStr(InStr(1, sLineName, " - ", CompareMethod.Text) + 3, sLineName, " - ", CompareMethod.Text)
        If iPos > 0 Then
            sLineNameTemp = Left(sLineName, iPos - 1)
        End If
        Return sLineNameTemp
    End Function

    '*******************************************************************************************
    'The current login was initialized with the identifiaction stage credentials
    'but this attribute can be modified by the client depending on user authentications.
    '*******************************************************************************************

    <ComVisible(False)> Public Property UserLogin() As String
        Get
            ' Setting the login also updates the session's login, creating a session after
            ' Terminate. OxoUserProfile reads this value to ask the server for the profile.
            UserLogin = m_login
        End Get
        Set(ByVal value As String)
            m_login = value
            session.UserLogin = m_login
        End Set
    End Property

    '*******************************************************************************************
    'The current password is tightly associated to the login:
    'it can be modified in the same way as the login depending on user authentications
    '*******************************************************************************************
    <ComVisible(False)> Public Property UserPassword() As String
        Get
            UserPassword = m_password
        End Get
        Set(ByVal value As String)
            m_password = value
            session.Password = m_password
        End Set
    End Property

    '*******************************************************************************************
    'Oxo user profile
    'We need this attribute in order to know the vmail subscribe and service indication codes
    '*******************************************************************************************
    <ComVisible(False)> ReadOnly Property OxoUserProfile() As OxoService.OXOuserProfile
        Get
            ' The profile is fetched from the server once and cached. If fetching fails, the error
            ' is logged, the field stays Nothing, and the next read tries again.
            Try
                If m_OxoUserProfile Is Nothing Then
                    Dim oOxoUserProfileResult As OxoService.OXOuserProfileResult
                    oOxoUserProfileResult = m_Session.getOXOUserProfile(UserLogin)
                    m_OxoUserProfile = oOxoUserProfileResult.oxoUserProfile
                End If
            Catch e As Exception
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, "OxoUserProfile exception occur: " & e.ToString)
            End Try
            OxoUserProfile = m_OxoUserProfile
        End Get
    End Property

    <ComVisible(False)> Public Property ExpectServiceStateNotification() As Boolean
        Get
            ExpectServiceStateNotification = m_bExpectServiceStateNotification
        End Get
        Set(ByVal value As Boolean)
            m_bExpectServiceStateNotification = value
        End Set
    End Property

    ''' <summary>
    ''' The server's current line number replaces Address, which then no longer falls back to
    ''' LineName.
    ''' </summary>
    Private Sub OnUserInformation(ByVal CurrentLineNumber As String) Handles m_Session.OnUserInformation
        Address = CurrentLineNumber
    End Sub

    '*******************************************************************************************
    'Monitoring services
    '*******************************************************************************************
    <DispId(17)> Public Function Monitor(ByRef Mode As aocMonitorModes, Optional ByRef Login As String = "", Optional ByRef Password As String = "") As Boolean
        ' Acts only from Idle, so a call made while a subscription is pending or active returns
        ' False and changes nothing. The line is first marked out of service, which raises
        ' PropertyChange only if it was in service. OnPhoneSubscription later moves the line to
        ' Monitoring. The return value is the session's subscription result.
        Dim EventSubResult As Boolean
        Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem::Monitor(): ")
        If mvarStateMonitoring = MonitoringState.Idle Then
            mvarStateMonitoring = MonitoringState.InProgress
            EventSubResult = m_Session.PhoneEventSubscription
            DoPropertyChangeEvent(aocExtensionProperties.PropConnectionState, aocExtensionStates.StateOutOfService)
            mvarMonitorReport = 0

            CallItems.UpdateCallsCapabilities()
        End If
        Return EventSubResult
    End Function

    ''' <summary>
    ''' Runs for a stop sent by the server and, through MonitorStop, for a local stop, and it logs
    ''' out only for a local stop. When the line was not Idle, it moves to Idle and out of service
    ''' without a PropertyChange event. The IP helper is then closed if it exists and MonitoringStop
    ''' is raised. ReinitStaticState runs in Finally, so cached forward and DND values are cleared
    ''' even if a client handler throws. The stop flag is cleared at the end in every case.
    ''' </summary>
    Private Sub OnMonitoringStop() Handles m_Session.MonitoringStop
        mvarMonitorReport = 0

        If m_bMonitoringStopRequested Then
            m_Session.Logout()
        End If

        If (mvarStateMonitoring <> MonitoringState.Idle) Then
            Try
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event MonitoringStop Address: " + Address.ToString)
                mvarStateMonitoring = MonitoringState.Idle
                m_ConnectionState = aocExtensionStates.StateOutOfService
                If Not (m_IpApi Is Nothing) Then
                    IPAPI.IPSetClose()
                End If

                RaiseEvent MonitoringStop(Address)
            Catch e As Exception
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, " Raise Event MonitoringStop exception " & e.ToString)
            Finally
                ReinitStaticState()
            End Try
        End If

        m_bMonitoringStopRequested = False

    End Sub

    ''' <summary>
    ''' Marks the line as monitored and sets MonitorReport to 1. Only subscriptions after the first
    ''' one that found the IP helper created reinitialize it; that first one merely clears
    ''' bFirstInit. Monitoring is raised before the service state, so clients see the line monitored
    ''' first. Without an expected service-state notification, the line is declared in service here;
    ''' otherwise OnPhoneStaticState2 decides.
    ''' </summary>
    Private Sub OnPhoneSubscription() Handles m_Session.PhoneEventSubscribed
        mvarStateMonitoring = MonitoringState.Monitoring
        mvarMonitorReport = 1
        Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event Monitoring Address: " + Address.ToString)
        If Not m_IpApi Is Nothing Then
            If Not bFirstInit Then
                IPAPI.IPSetInit(0)
            Else
                bFirstInit = False
            End If
        End If
        RaiseEvent Monitoring(Address)

        If Not m_bExpectServiceStateNotification Then
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Not expecting service state notification; Faking in service")
            DoPropertyChangeEvent(aocExtensionProperties.PropConnectionState, aocExtensionStates.StateInService)
        Else
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Expecting service state notification later; Not faking in service")
        End If
    End Sub
    ''' <summary>
    ''' The stop flag is set first so that OnMonitoringStop also logs out. TimeoutMs stays at 2000
    ''' for later calls on this session. Once the stop is sent, OnMonitoringStop runs here as well
    ''' (the stop of a running channel has run it already), so the line is Idle when this returns.
    ''' Always returns True.
    ''' </summary>
    <DispId(18)> Public Function MonitorStop() As Boolean
        Dim EventSubResult As Boolean
        m_bMonitoringStopRequested = True
        m_Session.TimeoutMs = 2000
        EventSubResult = m_Session.PhoneEventUnSubscription()

        OnMonitoringStop()

        EventSubResult = True
        Return EventSubResult
    End Function
    <DispId(19)> ReadOnly Property MonitorReport() As Integer
        Get
            MonitorReport = mvarMonitorReport
        End Get
    End Property
    ''' <summary>
    ''' Clears everything learned from static-state events and capabilities, so a later monitoring
    ''' session starts from defaults. The next static-state event then raises PropertyChange for any
    ''' active forward. The address objects are emptied in place rather than replaced, so references
    ''' already handed out see the cleared values. Connection state is not touched here; the caller
    ''' sets it.
    ''' </summary>
    Private Sub ReinitStaticState()
        m_bDND = False
        m_CallCapabilities = 0
        m_Capabilities = 0
        If Not (m_ForwardAddress Is Nothing) Then
            m_ForwardAddress.Empty()
        End If
        m_ForwardToVoiceMail = False
        mvarFwdDelay = 0
        mvarIsNomadicActivated = False
        If Not (mvarOnBusyForward Is Nothing) Then
            mvarOnBusyForward.Empty()
        End If
        If Not (mvarOnDelayForward Is Nothing) Then
            mvarOnDelayForward.Empty()
        End If
        mvarSpecificCapabilities = 0

        'PBase migration - part 2
        mvarTextForward = String.Empty
        If Not (mvarUncondForward Is Nothing) Then
            mvarUncondForward.Empty()
        End If

    End Sub

    ''' <summary>
    ''' Reconciles the full list of calls in a call-state event with CallItems. Counts are compared
    ''' first, with dialing calls and items that have a consultation call counted as extra. If the
    ''' event has more calls, unknown calls with a number or name are added; if it has fewer, items
    ''' missing from the event are force-released and removed. Each call in the event is then routed
    ''' to its item or consultation call, and calls in init state are bound to items still in
    ''' CallStateNone. An event with no content releases and removes every bound item.
    ''' </summary>
    Private Sub m_Session_OnCallState(ByVal EvtcallState As PhoneService.CallEvent) Handles m_Session.OnCallState
        Dim CurCallItem As CallItem
        Try
            If Not (EvtcallState.content Is Nothing) Then
                Dim UnknownNewDialTone As Integer
                Dim CurCall As PhoneService.Call
                For Each CurCall In EvtcallState.content
                    If (CurCall Is Nothing) = False Then 'sometimes an idle call comes inside the call content. It must be excluded
                        If CurCall.state = CallState.dialing Then
                            UnknownNewDialTone = UnknownNewDialTone + 1
                        End If
                    End If
                Next
                For Each CurCallItem In CallItems
                    If Not CurCallItem Is Nothing Then
                        If CurCallItem.AssociatedConsultationCall Is Nothing = False Then
                            UnknownNewDialTone = UnknownNewDialTone + 1
                        End If
                    End If
                Next
                ' Example: an event with three calls, one of them dialing, plus one item that has
                ' a consultation call gives 1 + 1 + 1 = 3, so neither branch runs. With no dialing
                ' call and no consultation the sum is 1, and 3 > 1 takes the add branch.
                If EvtcallState.content.Length <> CallItems.Count + UnknownNewDialTone Then
                    If EvtcallState.content.Length > CallItems.Count + UnknownNewDialTone Then
                        Dim isMatched As Boolean
                        'Case of call consultations, the callrefs are not zero. If the consultee hangs up,
                        'the onstaticstate event will miss it. We prevent this misfortune with the following loop
                        For i As Integer = 0 To EvtcallState.content.Length - 1
                            If EvtcallState.content(i) Is Nothing Then Continue For
                            isMatched = False
                            For Each CurCallItem In CallItems
                                If CurCallItem.CallID = EvtcallState.content(i).callRef Then
                                    isMatched = True
                                    Exit For
                                Else
                                    'Second possibility for the event to be associated to an existing call
                                    If (CurCallItem.AssociatedConsultationCall Is Nothing) = False Then
                                        If CurCallItem.AssociatedConsultationCall.CallID = EvtcallState.content(i).callRef Then
                                            isMatched = True
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                            If isMatched = False Then
                                ' An unmatched call is added only if it has a number or name and
                                ' is not releasing, so anonymous calls and calls already ending
                                ' create no item. The new item is bound to the callRef at once.
                                If (EvtcallState.content(i).number.Length <> 0 Or EvtcallState.content(i).name.Length <> 0) AndAlso EvtcallState.content(i).state <> CallState.releasing Then
                                    Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "OnCallState 1-CallItem.Add() CallID: " & EvtcallState.content(i).callRef)
                                    CurCallItem = CallItems.Add("")
                                    CurCallItem.CallID = EvtcallState.content(i).callRef

                                End If
                            End If
                        Next
                    Else
                        'Why: This code block is executed to handle the cases where the Onstaticstate event happens before the Oncallstate events.
                        'Under certain situations, the callRef of the events may be uninitialized (it happens bas calls that rapidly go from one state to the other)
                        'When a call is removed, the callrefs may not matched to those in the active calls. Whitch implies that we may miss releases 
                        'Restriction: It is not possible to measure the effectiveness of the control above in the case of conferences as I do not have any conference 
                        'capability within TC-PBX at the time I am writting this comment
                        'When: MUST BE EXECUTED ON A CALL STATE EVENT
                        Dim ToRemoveCollection As Collection

                        ToRemoveCollection = New Collection

                        ' An item is force-released when its callRef is absent, and its
                        ' consultation call is released when that callRef is absent. The item is
                        ' removed only when both are absent, so a main call that ended while its
                        ' consultation goes on keeps its item. An item not yet bound (CallID -1,
                        ' just added by MakeCall) waits for its call, as with an empty list.
                        For Each CurCallItem In CallItems
                            Dim FlagIsPresent As Boolean = False
                            Dim FlagIsPresentConsult As Boolean = False

                            If Not (CurCallItem Is Nothing) Then
                                For i As Integer = 0 To EvtcallState.content.Length - 1
                                    If EvtcallState.content(i) Is Nothing Then Continue For
                                    If EvtcallState.content(i).callRef = CurCallItem.CallID Then
                                        FlagIsPresent = True
                                    End If
                                    If (CurCallItem.AssociatedConsultationCall Is Nothing) = False Then
                                        If EvtcallState.content(i).callRef = CurCallItem.AssociatedConsultationCall.CallID Then
                                            FlagIsPresentConsult = True
                                            If FlagIsPresent Then Exit For
                                        End If
                                    End If
                                Next
                                If FlagIsPresent = False And FlagIsPresentConsult = False Then
                                    Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Ref call and consult call cleared")
                                End If
                                If FlagIsPresentConsult = False AndAlso Not CurCallItem.AssociatedConsultationCall Is Nothing Then
                                    CurCallItem.CallItem_Released(True, CallState.unknown) 'Force a release of the call item
                                End If
                                If FlagIsPresent = False AndAlso CurCallItem.CallID <> -1 Then
                                    CurCallItem.CallItem_Released(False, CallState.unknown) 'Force a release of the call item
                                    If FlagIsPresentConsult = False Then
                                        ToRemoveCollection.Add(CurCallItem)
                                    End If
                                End If
                            End If
                        Next
                        ' Removal waits until the scan has finished, so the loop does not run over
                        ' items while they are being removed.
                        If ToRemoveCollection.Count > 0 Then

                            For Each UnKnownCallItem As Object In ToRemoveCollection
                                CallItems.Remove(CType(UnKnownCallItem, CallItem).EntryID)
                            Next
                        End If
                        ToRemoveCollection = Nothing
                    End If
                End If
                For i As Integer = 0 To EvtcallState.content.Length - 1

                    For Each CurCallItem In CallItems
                        If Not EvtcallState.content(i) Is Nothing Then

                            ' A call in init state is bound to the first item still in
                            ' CallStateNone, such as one just created by MakeCall, and the same is
                            ' done for a consultation call. The match test below then routes the
                            ' event to that item.
                            If (EvtcallState.content(i).state = CallState.init) And (CurCallItem.State = CallItem.aocCallStates.CallStateNone) Then


                                CurCallItem.CallID = EvtcallState.content(i).callRef
                            ElseIf (Not CurCallItem.AssociatedConsultationCall Is Nothing) Then
                                If ((EvtcallState.content(i).state = CallState.init) And (CurCallItem.AssociatedConsultationCall.State = CallItem.aocCallStates.CallStateNone)) Then
                                    CurCallItem.AssociatedConsultationCall.CallID = EvtcallState.content(i).callRef
                                End If
                            End If

                            ' Each call in the event goes to at most one item or consultation
                            ' call, the first whose CallID matches. Exit For then stops the inner
                            ' loop.
                            If CurCallItem.CallID = EvtcallState.content(i).callRef Then
                                CurCallItem.OnCallState(EvtcallState.content(i))
                                Exit For
                            Else
                                If Not (CurCallItem.AssociatedConsultationCall Is Nothing) Then
                                    If CurCallItem.AssociatedConsultationCall.CallID = EvtcallState.content(i).callRef Then
                                        CurCallItem.AssociatedConsultationCall.OnCallState(EvtcallState.content(i))
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Else

                ' No content means no calls remain at the phone. Each bound item gets a Nothing
                ' state, loses its consultation call and is removed. Unbound items with CallID -1
                ' are kept, because they are still waiting for their call.
                Dim ToRemoveCollection As Collection
                ToRemoveCollection = New Collection
                For Each CurCallItem In CallItems
                    If CurCallItem.CallID <> -1 Then
                        CurCallItem.OnCallState(Nothing)
                        If Not (CurCallItem.AssociatedConsultationCall Is Nothing) Then
                            CurCallItem.AssociatedConsultationCall = Nothing
                        End If
                        Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, " ExtensionItem.OnCallState => CallItems.remove() Indexkey: " + CurCallItem.EntryID)
                        ToRemoveCollection.Add(CurCallItem)
                    End If
                Next
                If ToRemoveCollection.Count > 0 Then
                    For Each UnKnownCallItem As Object In ToRemoveCollection
                        CallItems.Remove(CType(UnKnownCallItem, CallItem).EntryID)
                    Next
                End If
                ToRemoveCollection = Nothing
            End If
            'Used for removing an avaya device capacity since we have more call appearances on the line than the number of devices used in the case of 1 line, 1 device

            CallItems.UpdateCallsCapabilities()
        Catch e As Exception
            ' Any failure is logged and the event is dropped, so the exception does not propagate
            ' back into the session's event raise.
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, e.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Handles a change to a single call. The first pass binds the event to an item with the same
    ''' callRef or, for an outgoing call only, to an unbound item with CallID -1. The second pass
    ''' forwards the change, and removes the item when the call is no longer present. If no main
    ''' item matched, consultation calls are tried. A consultation not yet identified is bound when
    ''' its main call is on hold for consultation or consultation-connected. A call matched nowhere
    ''' gets a new item only if it carries a number or name, is a callback, or is incoming.
    ''' </summary>
    Private Sub m_Session_OnCallChange(ByVal EvtcallChangedState As PhoneService.callChangedEvent) Handles m_Session.OnCallChange
        Dim CurCallItem As CallItem
        Dim isFound As Boolean = False
        Try
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Begin Sub ExtensionItem.OnCallChange CallID:" & EvtcallChangedState.callRef)

            ' Finds a Call Item matching the call ID provided of finds an empty call item
            '---------------------------------------------------------------------------

            For Each CurCallItem In CallItems
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, " ExtensionItem.OnCallChange CallItem.CallID: " & CurCallItem.CallID & " origin: " & EvtcallChangedState.origin)
                ' Finds the call Item
                '--------------------
                If (CurCallItem.CallID = EvtcallChangedState.callRef) Then
                    Exit For
                    ' If no call Item is found, finds the only empty one
                ElseIf (CurCallItem.CallID = -1 And (EvtcallChangedState.origin = OxoCallOrigin.origin_internal_outgoing Or EvtcallChangedState.origin = OxoCallOrigin.origin_external_outgoing)) Then
                    Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, " ExtensionItem.OnCallChange => Associate to makecall")
                    CurCallItem.CallID = EvtcallChangedState.callRef
                    Exit For
                End If
            Next

            ' One call Item managed, the tapi 3 notification is fowarded to the call Item
            '----------------------------------------------------------------------------

            For Each CurCallItem In CallItems
                If (CurCallItem.CallID = EvtcallChangedState.callRef) Then
                    Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, " ExtensionItem.OnCallChange => isFound = True")
                    isFound = True
                    If EvtcallChangedState.callIsPresent Then
                        CurCallItem.OnCallChange(EvtcallChangedState)
                        Exit For
                    Else 'Delete the call because it is not present and release some extent of properties
                        CurCallItem.OnCallChange(EvtcallChangedState)
                        Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, " ExtensionItem.OnCallChange => CallItems.remove() Indexkey: " + CurCallItem.EntryID)
                        CallItems.Remove(CurCallItem.EntryID)
                    End If
                End If
            Next

            If isFound = False Then

                ' Consulted call Item and consulting call Item should be treated in the same way
                '------------------------------------------------------------------------------

                For Each CurCallItem In CallItems
                    If (Not (CurCallItem.AssociatedConsultationCall Is Nothing)) Then
                        If (CurCallItem.AssociatedConsultationCall.CallID = -1) And ((CurCallItem.State = CallItem.aocCallStates.CallStateOnHoldForConsultation) Or (CurCallItem.State = CallItem.aocCallStates.CallStateConsultationConnected)) Then
                            ' Helps find the consultation call (which media is already, connected and which call ID not identified yet)
                            CurCallItem.AssociatedConsultationCall.CallID = EvtcallChangedState.callRef
                        End If
                        If CurCallItem.AssociatedConsultationCall.CallID = EvtcallChangedState.callRef Then
                            isFound = True
                            If EvtcallChangedState.callIsPresent = True Then
                                CurCallItem.AssociatedConsultationCall.OnCallChange(EvtcallChangedState)
                                Exit For
                            Else 'Delete the call because it is not present and release some extent of properties
                                ' A consultation call that disappears is notified of the change
                                ' and given a Nothing state, as a released call would be. It is
                                ' then detached from its main call, which keeps its own item.
                                CurCallItem.AssociatedConsultationCall.OnCallChange(EvtcallChangedState)
                                CurCallItem.AssociatedConsultationCall.OnCallState(Nothing)
                                CurCallItem.AssociatedConsultationCall = Nothing
                            End If
                        End If
                    End If
                Next
            End If

            ' Creates a new Call Item for the CallRef event, if no call Item was found or if
            ' the new call Item is for a call not yet detected in the service state event or
            ' the new call Item is for a call created by another TAPI application
            '----------------------------------------------------------------------------

            If (isFound = False) Then
                ' Example: an incoming call with no number or name still gets an item because of
                ' its origin. An outgoing call with no number, name or callback cause that matched
                ' nothing is ignored.
                If (Not (EvtcallChangedState.number.Length = 0) Or Not (EvtcallChangedState.name.Length = 0) Or EvtcallChangedState.cause = CallCause.callBack Or (EvtcallChangedState.origin = OxoCallOrigin.origin_internal_incoming Or EvtcallChangedState.origin = OxoCallOrigin.origin_external_incoming)) Then
                    Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, " ExtensionItem.OnCallChange 2-CallItem.Add() CallID:" & EvtcallChangedState.callRef)
                    CurCallItem = CallItems.Add("")
                    CurCallItem.CallID = EvtcallChangedState.callRef
                    CurCallItem.OnCallChange(EvtcallChangedState)
                End If
            End If

            CallItems.UpdateCallsCapabilities()
        Catch e As Exception
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, e.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' PropertyChange for PropNomadic carries the text "local", or the home number in private-phone
    ''' mode. After one private-phone event has been seen, every later local event is reported.
    ''' </summary>
    Private Sub m_Session_OnNomadeState(ByVal EvtNomadeState As PhoneService.NomadeStateEvent) Handles m_Session.OnNomadeState
        If (EvtNomadeState.state = PhoneService.NomadMode.local) Then

            If (m_IsNomad = True) Then
                RaiseEvent PropertyChange(aocExtensionProperties.PropNomadic, "local")
            End If

        ElseIf (EvtNomadeState.state = PhoneService.NomadMode.privatePhone) Then
            m_IsNomad = True

            RaiseEvent PropertyChange(aocExtensionProperties.PropNomadic, EvtNomadeState.homeNumber)

        End If

    End Sub
    Private Sub m_Session_OnPersonalAttendantState(ByVal EvtPersonalAttendantState As PhoneService.PersonalAttendantStateEvent) Handles m_Session.OnPersonalAttendantState

    End Sub
    ''' <summary>
    ''' Turns one static-state event into PropertyChange events. DND is raised only when it differs,
    ''' always with 0 as the value. The single forward state fills at most one of the unconditional,
    ''' on-busy and on-no-answer numbers and leaves the others empty. Each number is compared with
    ''' the stored canonical number, so only real changes are raised. The text forward is raised on
    ''' every event, changed or not.
    ''' </summary>
    Private Sub m_Session_OnPhoneStaticState(ByVal EvtStaticState As PhoneService.PhoneStaticStateEvent) Handles m_Session.OnPhoneStaticState
        Dim NewCallForwardOnBusyNumber As String
        Dim NewUncondForwardNumber As String = ""
        Dim NewTextForwardText As String
        Dim NewOnDelayForwardNumber As String
        Dim CallforwardToVoiceMailBox As Boolean
        NewOnDelayForwardNumber = ""
        NewCallForwardOnBusyNumber = ""
        NewTextForwardText = ""
        CallforwardToVoiceMailBox = False
        If m_bDND <> EvtStaticState.content.doNotDisturbActivated Then
            'DND State has changed
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropDND.ToString & "State: " & m_bDND.ToString)
            If EvtStaticState.content.doNotDisturbActivated Then
                m_bDND = True
                RaiseEvent PropertyChange(aocExtensionProperties.PropDND, 0)
            Else
                m_bDND = False
                RaiseEvent PropertyChange(aocExtensionProperties.PropDND, 0)
            End If
        End If
        'Check forward to voice mail State
        If EvtStaticState.content.forwardState.targetType = AlcForwardTargetType.VOICE_MAIL Then
            If EvtStaticState.content.forwardState.type <> AlcForwardType.NO_FORWARD Then
                CallforwardToVoiceMailBox = True
            End If
        End If
        Select Case EvtStaticState.content.forwardState.targetType
            Case AlcForwardTargetType.NONE
                NewUncondForwardNumber = ""
                NewCallForwardOnBusyNumber = ""
                NewOnDelayForwardNumber = ""
            Case AlcForwardTargetType.NUMBER, AlcForwardTargetType.VOICE_MAIL
                'case VoiceMailbox
                Select Case EvtStaticState.content.forwardState.type

                    Case AlcForwardType.NO_FORWARD
                        NewUncondForwardNumber = ""
                        NewCallForwardOnBusyNumber = ""
                        NewOnDelayForwardNumber = ""

                    Case AlcForwardType.IMMEDIATE
                        ' ForwardAddress receives the reported name and the number in both forms.
                        ' The stored forward for the matching type is filled from it below with
                        ' Assign.
                        ForwardAddress.FirstName = EvtStaticState.content.forwardState.firstName
                        ForwardAddress.Name = EvtStaticState.content.forwardState.name
                        ForwardAddress.DialableNumber = EvtStaticState.content.forwardState.targetNumber
                        ForwardAddress.CanonicalNumber = EvtStaticState.content.forwardState.targetNumber


                        NewUncondForwardNumber = EvtStaticState.content.forwardState.targetNumber
                        NewCallForwardOnBusyNumber = ""
                        NewOnDelayForwardNumber = ""

                    Case AlcForwardType.ON_BUSY
                        ForwardAddress.FirstName = EvtStaticState.content.forwardState.firstName
                        ForwardAddress.Name = EvtStaticState.content.forwardState.name
                        ForwardAddress.DialableNumber = EvtStaticState.content.forwardState.targetNumber
                        ForwardAddress.CanonicalNumber = EvtStaticState.content.forwardState.targetNumber


                        NewCallForwardOnBusyNumber = EvtStaticState.content.forwardState.targetNumber
                        NewUncondForwardNumber = ""
                        NewOnDelayForwardNumber = ""

                    Case AlcForwardType.ON_NO_ANSWER
                        ForwardAddress.FirstName = EvtStaticState.content.forwardState.firstName
                        ForwardAddress.Name = EvtStaticState.content.forwardState.name
                        ForwardAddress.DialableNumber = EvtStaticState.content.forwardState.targetNumber
                        ForwardAddress.CanonicalNumber = EvtStaticState.content.forwardState.targetNumber
                        NewUncondForwardNumber = ""
                        NewCallForwardOnBusyNumber = ""
                        NewOnDelayForwardNumber = EvtStaticState.content.forwardState.targetNumber
                End Select

            ' A text forward leaves all three number forwards empty, so any number forward still
            ' stored is reported as cleared.
            Case AlcForwardTargetType.TEXT_MESSAGE
                NewTextForwardText = EvtStaticState.content.forwardState.targetNumber
        End Select

        If CallforwardToVoiceMailBox <> m_ForwardToVoiceMail Then
            If CallforwardToVoiceMailBox Then
                m_ForwardToVoiceMail = True
            Else
                m_ForwardToVoiceMail = False
            End If
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropVoiceMailForward.ToString & " State: " & m_ForwardToVoiceMail.ToString)
            RaiseEvent PropertyChange(aocExtensionProperties.PropVoiceMailForward, m_ForwardToVoiceMail)
        End If

        ' Example: the stored unconditional forward is 3000 and the event reports ON_BUSY to 2001.
        ' The unconditional number becomes empty, so PropUncondForward is raised with "". On-busy
        ' changes from empty to 2001 and is raised with the new number. Assign takes the values
        ' ForwardAddress holds after the assignments above.
        If NewUncondForwardNumber <> mvarUncondForward.CanonicalNumber Then
            If NewUncondForwardNumber.Length = 0 Then
                mvarUncondForward.CanonicalNumber = ""
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropUncondForward.ToString & " Number: None")
                RaiseEvent PropertyChange(aocExtensionProperties.PropUncondForward, "")
            Else
                mvarUncondForward.Assign(ForwardAddress)
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropUncondForward.ToString & " Number: " & mvarUncondForward.ToString)
                RaiseEvent PropertyChange(aocExtensionProperties.PropUncondForward, mvarUncondForward.CanonicalNumber)
            End If
        End If

        If NewCallForwardOnBusyNumber <> mvarOnBusyForward.CanonicalNumber Then
            If NewCallForwardOnBusyNumber.Length = 0 Then
                mvarOnBusyForward.CanonicalNumber = ""
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropOnBusyForward.ToString & " Number: None")
                RaiseEvent PropertyChange(aocExtensionProperties.PropOnBusyForward, "")
            Else
                mvarOnBusyForward.Assign(ForwardAddress)
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropOnBusyForward.ToString & " Number: " & mvarOnBusyForward.ToString)
                RaiseEvent PropertyChange(aocExtensionProperties.PropOnBusyForward, mvarOnBusyForward.CanonicalNumber)
            End If
        End If
        If NewOnDelayForwardNumber <> mvarOnDelayForward.CanonicalNumber Then
            If NewOnDelayForwardNumber.Length = 0 Then
                mvarOnDelayForward.CanonicalNumber = ""
                ' Clearing the delay forward also zeroes FwdDelay. Setting it stores the server's
                ' duration, which Forward sends in seconds.
                mvarFwdDelay = 0
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropOnDelayForward.ToString & " Number: None")
                RaiseEvent PropertyChange(aocExtensionProperties.PropOnDelayForward, "")
            Else
                mvarOnDelayForward.Assign(ForwardAddress)
                mvarFwdDelay = EvtStaticState.content.forwardState.duration
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropOnDelayForward.ToString & " Number: " & mvarOnDelayForward.ToString & " Delay: " & mvarFwdDelay.ToString)
                RaiseEvent PropertyChange(aocExtensionProperties.PropOnDelayForward, mvarOnDelayForward.CanonicalNumber)
            End If
        End If
        If NewTextForwardText.Length = 0 Then
            mvarTextForward = ""
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropOnTextForward.ToString & " Text: None")
            RaiseEvent PropertyChange(aocExtensionProperties.PropOnTextForward, "")
        Else
            mvarTextForward = NewTextForwardText
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "Raise Event PropertyChange: " & aocExtensionProperties.PropOnTextForward.ToString & " Text: <" & mvarTextForward & ">")
            RaiseEvent PropertyChange(aocExtensionProperties.PropOnTextForward, mvarTextForward)
        End If
    End Sub
    ''' <summary>
    ''' The line counts as in service only when the event has content and both the logical and the
    ''' physical out-of-service flags are False. A missing event or missing content reports out of
    ''' service. DoPropertyChangeEvent raises only on an actual transition.
    ''' </summary>
    Private Sub m_Session_OnPhoneStaticState2(ByVal EvtStaticState2 As PhoneService.PhoneStaticStateEvent2) Handles m_Session.OnPhoneStaticState2

        Dim newState As Integer = aocExtensionStates.StateOutOfService
        Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, "ExtensionItem OnPhoneStaticState2 handler")
        If Not (EvtStaticState2 Is Nothing) AndAlso Not (EvtStaticState2.content Is Nothing) Then
            If EvtStaticState2.content.outOfServiceLogic = False And EvtStaticState2.content.outOfServicePhysic = False Then
                newState = aocExtensionStates.StateInService
            End If
        End If
        DoPropertyChangeEvent(aocExtensionProperties.PropConnectionState, newState)
    End Sub

    ''' <summary>
    ''' Relays the server's unanswered-call notice to clients without any of its details.
    ''' </summary>
    Private Sub m_Session_OnUnanswdCallNotif(ByVal EvtUnanswerCallNotif As PhoneService.UnansweredCallEvent) Handles m_Session.OnUnanswdCallNotif
        RaiseEvent UnanswdCallNotif()

    End Sub
    ''' <summary>
    ''' Only callers change this flag, through IsNomadicActivated, and ReinitStaticState clears it.
    ''' nomadLogin and nomadLogout do not change it.
    ''' </summary>
    Private mvarIsNomadicActivated As Boolean = False

    '*******************************************************************************************
    'Nomad login finction
    '*******************************************************************************************
    <DispId(39)> Public Function nomadLogin(ByRef HomeNumber As String) As Boolean
        ' Returns True only when the server answers with status code 0. A Nothing status, a
        ' non-zero code or an exception is logged and gives False. As in Forward, the home number
        ' is first translated to its dialable form, falling back to the raw input.
        Dim bReturn As Boolean = False
        Try
            Dim objNomadLogin As New NomadLogin
            Dim oRes As AlcStatus
            If (m_Session.SessionID.Length = 0) Then
                m_Session.Login()
            End If
            'Translate input string
            Dim newAddress As New Address
            Dim dialableHomeNumber As String
            newAddress.Number(ValtaZa.Address.lanralinAddressCallOrigin.OriginApi) = HomeNumber
            If newAddress.DialableNumber.Length <> 0 Then
                dialableHomeNumber = newAddress.DialableNumber
            Else
                dialableHomeNumber = HomeNumber
            End If
            objNomadLogin.homeNumber = dialableHomeNumber
            objNomadLogin.mode = NomadMode.privatePhone

            'Log the nomadic agent in
            oRes = m_Session.nomadLogin(objNomadLogin)
            If Not oRes Is Nothing Then
                If oRes.code = 0 Then
                    bReturn = True
                Else
                    Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, _
                        "nomadLogin result error- Code: " & oRes.code.ToString & " - Label: " & oRes.label)
                End If
            Else
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, _
                "nomadLogin result is nothing")
            End If
        Catch e As Exception
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, _
                         "nomadLogin exception occur: " & e.ToString)

        End Try
        Return bReturn
    End Function

    '*******************************************************************************************
    'Nomad logout finction
    '*******************************************************************************************
    <DispId(40)> Public Function nomadLogout() As Boolean
        ' Follows the same result rules as nomadLogin: True only for status code 0, and a Nothing
        ' status, a non-zero code or an exception gives False after logging.
        Dim bReturn As Boolean = False
        Try
            Dim oRes As AlcStatus
            If (m_Session.SessionID.Length = 0) Then
                m_Session.Login()
            End If
            oRes = m_Session.nomadLogout()
            If Not oRes Is Nothing Then
                If oRes.code = 0 Then
                    bReturn = True
                Else
                    Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, _
                        "nomadLogout result error- Code: " & oRes.code.ToString & " - Label: " & oRes.label)
                End If
            Else
                Log_const.MyGLog.Add(Assembly.valtaza, Severity.Information, Category.Comments, _
                "nomadLogout result is nothing")
            End If
        Catch e As Exception
            Log_const.MyGLog.Add(Assembly.valtaza, Severity.Error, Category.Error_Recovery, _
                         "nomadLogout exception occur: " & e.ToString)

        End Try
        Return bReturn
    End Function
    <DispId(41)> Public Property IsNomadicActivated() As Boolean
        Get
            IsNomadicActivated = mvarIsNomadicActivated
        End Get
        Set(ByVal Value As Boolean)
            mvarIsNomadicActivated = Value
        End Set
    End Property
    ''' <summary>
    ''' Polls the server's static state and replays what is active as PropertyChange events without
    ''' updating any stored field, so clients can resynchronize. Inactive settings raise nothing,
    ''' unlike in OnPhoneStaticState. Every path returns False, because Nothing converts to False
    ''' for a Boolean.
    ''' </summary>
    <DispId(42)> Public Function GetForwardStateByEvent() As Boolean
        Dim TmpPhoneStaticState As New PhoneService.AlcStaticState
        Dim NewCallForwardOnBusyNumber As String = ""
        Dim NewUncondForwardNumber As String = ""
        Dim NewTextForwardText As String = ""
        Dim NewOnDelayForwardNumber As String = ""
        If (Not (m_Session Is Nothing)) Then
            TmpPhoneStaticState = m_Session.getStaticState()

            If Not (TmpPhoneStaticState Is Nothing) Then

                If TmpPhoneStaticState.doNotDisturbActivated = True Then
                    RaiseEvent PropertyChange(aocExtensionProperties.PropDND, 0)
                End If
                If TmpPhoneStaticState.forwardState.targetType = AlcForwardTargetType.VOICE_MAIL Then
                    If TmpPhoneStaticState.forwardState.type <> AlcForwardType.NO_FORWARD Then
                        RaiseEvent PropertyChange(aocExtensionProperties.PropVoiceMailForward, m_ForwardToVoiceMail)
                    End If
                End If

                Select Case TmpPhoneStaticState.forwardState.targetType

                    Case AlcForwardTargetType.NUMBER, AlcForwardTargetType.VOICE_MAIL
                        Select Case TmpPhoneStaticState.forwardState.type

                            Case AlcForwardType.IMMEDIATE
                                NewUncondForwardNumber = TmpPhoneStaticState.forwardState.targetNumber

                                RaiseEvent PropertyChange(aocExtensionProperties.PropUncondForward, NewUncondForwardNumber)

                            Case AlcForwardType.ON_BUSY
                                NewCallForwardOnBusyNumber = TmpPhoneStaticState.forwardState.targetNumber

                                RaiseEvent PropertyChange(aocExtensionProperties.PropOnBusyForward, NewCallForwardOnBusyNumber)

                            Case AlcForwardType.ON_NO_ANSWER
                                NewOnDelayForwardNumber = TmpPhoneStaticState.forwardState.targetNumber

                                RaiseEvent PropertyChange(aocExtensionProperties.PropOnDelayForward, NewOnDelayForwardNumber)

                        End Select

                    Case AlcForwardTargetType.TEXT_MESSAGE
                        NewTextForwardText = TmpPhoneStaticState.forwardState.targetNumber
                        ' update tapi Address no traitment just report

                        RaiseEvent PropertyChange(aocExtensionProperties.PropOnTextForward, NewTextForwardText)

                End Select

            End If
        End If
        Return Nothing
    End Function
End Class

Imports CSBASE
Imports AocCommon
''' <summary>
''' Hidden from COM clients, so only .NET code in the same program can use this class; every value
''' it exposes comes from the registry through cCSProperty.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class AocConfig
    ''' <summary>
    ''' The SwitchName value under this key fills ProviderSwitchInfo.
    ''' </summary>
    Private Const TSP_TSPI_CSTA_KEY As String = "Software\Lormevan\TSpi_CSTA"
    ''' <summary>
    ''' The "Preferred Line" value under this key sets both PreferredLineName and the starting
    ''' LineName.
    ''' </summary>
    Private Const AOC_ValtaZa_PREFERENCE_KEY As String = "Software\Lormevan\4902\ValtaZa\Preference"

    ''' <summary>
    ''' The CurrentCSSessionId getter and setter both use this value name under the settings key, so
    ''' both work on the same registry entry.
    ''' </summary>
    Private Const CONFIG_CS_SESSION_ID As String = "CSSessionID"

    Public Event PropertyChange(ByVal iProperty As Integer, ByVal value As Integer)

    Public Sub New()
        ' Initialize is public, so calling it again rereads every value and resets AssociatedLine
        ' to -1.
        Initialize()
    End Sub

    ' Prepare the data from the registry
    Public Sub Initialize()
        ' Every value is read from the registry once, at construction; later registry changes are
        ' seen only through CurrentCSSessionId.
        Dim LoginReg As New cCSProperty("Software\Lormevan\4902\AOCPhone\Settings", "CSLogin", False)
        Dim PasswordReg As New cCSProperty("Software\Lormevan\4902\AOCPhone\Settings", "MBPKEY", False)
        ' Name of the switch
        Dim SwitchProperty As New cCSProperty(TSP_TSPI_CSTA_KEY, "SwitchName", False)
        Dim LineNameProperty As New cCSProperty(AOC_ValtaZa_PREFERENCE_KEY, "Preferred Line", False)
        Dim LineAddressProperty As New cCSProperty("Software\Lormevan\4902\AOCPhone\Settings", "CurrentEDN", False)
        ' CS info
        Dim CSIPAddressProperty As New cCSProperty("Software\Lormevan\4902\AOCPhone\Settings", "CSIpAddress", False)
        Dim CSPortProperty As New cCSProperty("Software\Lormevan\4902\AOCPhone\Settings", "CSPort", False)

        ' Load
        LoginReg.ReadReg()
        ' Each value is copied from RegValueData only after its ReadReg call, so the property gets
        ' what the registry holds now.
        UserLogin = LoginReg.RegValueData

        PasswordReg.ReadReg()
        UserPassword = PasswordReg.RegValueData

        SwitchProperty.ReadReg()
        ProviderSwitchInfo = SwitchProperty.RegValueData

        LineNameProperty.ReadReg()
        PreferredLineName = LineNameProperty.RegValueData
        ' LineName and PreferredLineName are separate fields, so changing LineName later leaves
        ' PreferredLineName as read.
        LineName = PreferredLineName
        ' PreferredLine is -1 when no preferred line name is stored, otherwise 1, matching the
        ' single line reported by LineCount.
        If (Len(PreferredLineName) = 0) Then
            ' Len returns 0 for Nothing as well as for "". A missing value gives -1, and a name
            ' such as "Line A" gives 1.
            PreferredLine = -1
        Else
            PreferredLine = 1
        End If

        LineAddressProperty.ReadReg()
        LineAddress = LineAddressProperty.RegValueData

        CSIPAddressProperty.ReadReg()
        Me.CSIPAddress = CSIPAddressProperty.RegValueData
        CSPortProperty.ReadReg()
        ' The port is kept as the string read, with no numeric conversion or range check.
        Me.CSPort = CSPortProperty.RegValueData

        ' No attached line yet
        AssociatedLine = -1

    End Sub

    ' Un-initialize

    Public Sub Terminate()

    End Sub

    ' Line Count
    Public ReadOnly Property LineCount() As Integer
        Get
            ' Always one line, whatever the registry holds.
            Return 1
        End Get
    End Property


    ''' <summary>
    ''' -1 means no line is attached. Initialize sets this, and only the public setter changes it.
    ''' </summary>
    Private m_iAssociatedLine As Integer
    Public Property AssociatedLine() As Integer
        Get
            Return m_iAssociatedLine
        End Get
        Set(ByVal Value As Integer)
            m_iAssociatedLine = Value
        End Set
    End Property

    Private m_iPreferredLine As Integer
    Public Property PreferredLine() As Integer
        Get
            Return m_iPreferredLine

        End Get
        Set(ByVal Value As Integer)

            m_iPreferredLine = Value

        End Set
    End Property

    ''' <summary>
    ''' Initialize never sets this field, so it stays at its default of 0 until a caller sets it.
    ''' </summary>
    Private m_iPreferredProvider As Integer
    Public Property PreferredProvider() As Integer
        Get
            Return m_iPreferredProvider

        End Get
        Set(ByVal Value As Integer)

            m_iPreferredProvider = Value

        End Set
    End Property


    ''' <summary>
    ''' LineName starts as the preferred line name, and callers may replace it.
    ''' </summary>
    Private m_LineName As String
    Public Property LineName() As String
        Get
            Return m_LineName

        End Get
        Set(ByVal Value As String)

            m_LineName = Value

        End Set
    End Property


    Private m_LineAddress As String
    Public Property LineAddress() As String
        Get
            Return m_LineAddress

        End Get
        Set(ByVal Value As String)

            m_LineAddress = Value

        End Set
    End Property

    Private m_ProviderSwitchInfo As String
    Public Property ProviderSwitchInfo() As String
        Get
            Return m_ProviderSwitchInfo

        End Get
        Set(ByVal Value As String)

            m_ProviderSwitchInfo = Value

        End Set
    End Property


    Private m_PreferredLineName As String
    Public Property PreferredLineName() As String
        Get
            Return m_PreferredLineName
        End Get

        Set(ByVal Value As String)
            m_PreferredLineName = Value
        End Set
    End Property


    Public Sub LineConfig(ByVal iLine As Integer)


    End Sub


    Public Sub LineRulesConfig(ByVal iLine As Integer)
    End Sub


    Private m_login As String
    Public Property UserLogin() As String
        Get
            Return m_login

        End Get
        Set(ByVal Value As String)

            m_login = Value

        End Set
    End Property


    Private m_password As String
    Public Property UserPassword() As String
        Get
            Return m_password

        End Get
        Set(ByVal Value As String)

            m_password = Value

        End Set
    End Property

    Private m_CSIPAddress As String
    Public Property CSIPAddress() As String
        Get
            Return m_CSIPAddress

        End Get
        Set(ByVal Value As String)

            m_CSIPAddress = Value

        End Set
    End Property

    Private m_CSPort As String
    Public Property CSPort() As String
        Get
            Return m_CSPort

        End Get
        Set(ByVal Value As String)

            m_CSPort = Value

        End Set
    End Property

    ''' <summary>
    ''' The getter overwrites this field on every read, so it never serves a stale value. The setter
    ''' updates it only when the registry is written.
    ''' </summary>
    Private m_CurrentCSSessionId As String
    Public Property CurrentCSSessionId() As String
        Get
            ' Read from the registry on every get, so a session ID written by another process is
            ' picked up.
            Dim CurrentCSSessionProperty As New cCSProperty("Software\Lormevan\4902\AOCPhone\Settings", CONFIG_CS_SESSION_ID, False)
            ' The value is read fresh here, so a session ID saved by another process since the
            ' last get is returned.
            CurrentCSSessionProperty.ReadReg()
            m_CurrentCSSessionId = CurrentCSSessionProperty.RegValueData
            Return m_CurrentCSSessionId
        End Get
        Set(ByVal Value As String)
            Dim CurrentCSSessionProperty As New cCSProperty("Software\Lormevan\4902\AOCPhone\Settings", CONFIG_CS_SESSION_ID, False)
            ' Reading first makes the comparison against the registry's current value, not the
            ' cached field.
            CurrentCSSessionProperty.ReadReg()
            ' The registry is written only when the value differs from the stored one. When they
            ' are equal, m_CurrentCSSessionId is left untouched.
            If CurrentCSSessionProperty.RegValueData <> Value Then
                ' RegValueData must be assigned before SaveReg, because SaveReg writes what the
                ' property object holds.
                CurrentCSSessionProperty.RegValueData = Value
                m_CurrentCSSessionId = Value
                CurrentCSSessionProperty.SaveReg()
            End If
        End Set
    End Property
End Class

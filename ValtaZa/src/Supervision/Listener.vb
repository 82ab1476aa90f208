' Declares the supervision enumerations for connection status and mode, device and forwarding
' states and site location, along with the device and site event handler delegates and the
' IListener contract. DeviceStates and DeviceForwardStates are bit sets. For example, a busy
' outgoing external device state is Busy Or External Or Outgoing, which is 2 + 32 + 128 = 162.
Imports AocCommon.Telephony.BusinessBaseComponents
Imports AocCommon.Telephony.BCComponents
Imports AocCommon
Imports PriritecExtentionCommon

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Logging

Namespace Supervision
    Public Enum ConnectionStatus
        OutOfService = 0
        InProgress = 1
        InService = 2
    End Enum

    Public Enum ConnectionMode
        Automatic = 0
        Pooling = 1
        HttpSoapEvent = 2
        Multicast = 3
        Simulation = 4
    End Enum

    <Flags()> _
   Public Enum DeviceStates
        None = 0
        Idle = 1
        Busy = 2
        Alerted = 4
        OutOfService = 8
        Internal = 16
        External = 32
        Incoming = 64
        Outgoing = 128
        Held = 256
    End Enum

    <Flags()> _
    Public Enum DeviceForwardStates
        None = 0
        OnBusy = 1
        Immediate = 2
        Nomad = 4
        OnDelay = 8
        DoNotDisturb = 16
        Text = 32
        VoiceMail = 64
        Office2Number = 128
        HomeNumber = 256
        MobileNumber = 512
        OtherNumber = 1024
    End Enum

    Public Enum SiteLocation
        Local = 0
        Remote = 1
    End Enum

    Public Delegate Sub DeviceEventHandler(ByVal sender As Object, ByVal e As DeviceEventArgs)
    Public Delegate Sub SiteEventHandler(ByVal sender As Object, ByVal e As SiteEventArgs)

    ''' <summary>
    ''' Because IListener inherits IDisposable, callers own each listener and should dispose of it.
    ''' Connect and Disconnect report their outcome as a Boolean.
    ''' </summary>
    Public Interface IListener
        Inherits IDisposable

        Event ConnectionStatusChangeEventHandler(ByVal sender As Object, ByVal CnxStatus As ConnectionStatusEventArgs)

        Function Connect() As Boolean
        Function Disconnect() As Boolean
    End Interface
End Namespace

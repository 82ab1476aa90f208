' Stand-in for the driver of an external USB handset (a device). Whether a handset is plugged in
' is the shared Present flag. The software puts the handset's audio path on or off hook and
' tells it whether a call rings; the hook switch is worked from outside with PressHookSwitch,
' which raises HookOff or HookOn while the handset is captured by a window.
Public Class HandSet

    Public Event HookOff()
    Public Event HookOn()

    Private Shared m_Present As Boolean
    Private m_Window As Integer
    Private m_OffHook As Boolean
    Private m_Ringing As Boolean

    ' A handset is plugged in. False until set: a machine has no handset.
    Public Shared Property Present() As Boolean
        Get
            Return m_Present
        End Get
        Set(ByVal Value As Boolean)
            m_Present = Value
        End Set
    End Property

    ' Window that receives the handset's messages, 0 when not captured.
    Public ReadOnly Property CaptureWindow() As Integer
        Get
            Return m_Window
        End Get
    End Property

    ' The audio path is off hook.
    Public ReadOnly Property OffHook() As Boolean
        Get
            Return m_OffHook
        End Get
    End Property

    ' The handset shows an incoming call ringing.
    Public ReadOnly Property Ringing() As Boolean
        Get
            Return m_Ringing
        End Get
    End Property

    Public Function Installed(ByVal flag As Boolean) As Boolean
        Return m_Present
    End Function

    ' The port is that of a serial handset; a USB one has none.
    Public Sub Capture(ByVal hWnd As Integer, ByVal port As Long)
        m_Window = hWnd
    End Sub

    Public Sub ReleaseCapture()
        m_Window = 0
    End Sub

    Public Sub OnHookHandset()
        m_OffHook = False
    End Sub

    Public Sub OffHookHandset()
        m_OffHook = True
    End Sub

    Public Sub NotifyRingingState(ByVal incoming As Boolean)
        m_Ringing = incoming
    End Sub

    ' The user lifts (offHook True) or puts down the handset. Nothing is reported unless a
    ' window has captured it.
    Public Sub PressHookSwitch(ByVal offHook As Boolean)
        If m_Window = 0 Then Exit Sub
        If offHook Then
            RaiseEvent HookOff()
        Else
            RaiseEvent HookOn()
        End If
    End Sub

End Class

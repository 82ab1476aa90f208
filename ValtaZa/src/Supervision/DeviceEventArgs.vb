' Event data carrying the single Device affected by a change, as passed to device-modified
' notifications.
Namespace Supervision
Public Class DeviceEventArgs
    Inherits EventArgs

    Private m_Device As Device

    Public Sub New(ByVal _device As Device)
        MyBase.New()
        m_Device = _device
    End Sub

    Public ReadOnly Property Device() As Device
        Get
            Return m_Device
        End Get
    End Property
End Class
End Namespace

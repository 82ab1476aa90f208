' Carries a device state and a forward state as an event payload. The only constructor takes no
' arguments, so both values start at their enum's zero value until the properties are set.
Namespace Supervision

    Public Class ChangeEventArgs
        Inherits System.EventArgs
        Private m_State As DeviceStates
        Private m_ForwardState As DeviceForwardStates

        Public Sub New()
            MyBase.New()
        End Sub

        Public Property State() As DeviceStates
            Get
                Return m_State
            End Get
            Set(ByVal Value As DeviceStates)
                m_State = Value
            End Set
        End Property

        Public Property ForwardState() As DeviceForwardStates
            Get
                Return m_ForwardState
            End Get
            Set(ByVal Value As DeviceForwardStates)
                m_ForwardState = Value
            End Set
        End Property
    End Class

End Namespace

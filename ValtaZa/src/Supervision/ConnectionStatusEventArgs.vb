' Event payload carrying one ConnectionStatus, given either to the constructor or through the
' property. The parameterless constructor leaves it at the enum's zero value.
Namespace Supervision

    Public Class ConnectionStatusEventArgs
        Inherits System.EventArgs
        Private m_CnxStatus As ConnectionStatus

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal cnxStatus As ConnectionStatus)
            m_CnxStatus = cnxStatus
        End Sub

        Public Property ConnectionStatus() As ConnectionStatus
            Get
                Return m_CnxStatus
            End Get
            Set(ByVal Value As ConnectionStatus)
                m_CnxStatus = Value
            End Set
        End Property
    End Class

End Namespace

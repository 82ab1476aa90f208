' Event data holding an array of supervision entries from the supervision service. The array is
' Nothing after construction until it is assigned through the Supervisions property.
Imports ValtaZa.SupervisionService

Namespace Supervision
Public Class UserUpdateEventArgs
    Inherits EventArgs

    Private m_Supervisions As ValtaZa.SupervisionService.Supervision()

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property Supervisions() As ValtaZa.SupervisionService.Supervision()
        Get
            Return m_Supervisions
        End Get
        Set(ByVal Value As ValtaZa.SupervisionService.Supervision())
            m_Supervisions = Value
        End Set
    End Property

End Class
End Namespace

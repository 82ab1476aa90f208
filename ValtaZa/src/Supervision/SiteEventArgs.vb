' Event data that carries a site's GUID for the SiteCollection events; the GUID can be replaced
' after construction.
Namespace Supervision

    Public Class SiteEventArgs
        Inherits EventArgs

        Private m_GUID As String

        Public Sub New(ByVal guid As String)
            m_GUID = guid
        End Sub

        Public Property GUID() As String
            Get
                Return m_GUID
            End Get
            Set(ByVal Value As String)
                m_GUID = Value
            End Set
        End Property

    End Class

End Namespace

' Exposes a messaging-service status code and label to COM as read-only properties. The values are
' filled by copying from an AlcStatus through SetFromBase, which the constructor taking a source
' calls.
Imports System.Runtime.InteropServices
Imports ValtaZa.MessagingService


<ComClass(MessagingResult.ClassId, MessagingResult.InterfaceId, MessagingResult.EventsId)> _
<ComVisible(True)>
Public Class MessagingResult
    Inherits AlcStatus

    Friend Const ClassId As String = "3C1B0DD9-29A7-475b-BA8D-BF9C64EEE992"
    Friend Const InterfaceId As String = "44E04D42-0ABB-41bb-BF58-701E75A36FE9"
    Friend Const EventsId As String = "25939735-D8A2-4752-8338-FC0627D51BF5"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Src As AlcStatus)
        MyBase.New()
        Me.SetFromBase(Src)
    End Sub

    Public Shadows ReadOnly Property code() As Integer
        Get
            Return MyBase.code
        End Get
    End Property

    Public Shadows ReadOnly Property label() As String
        Get
            Return MyBase.label
        End Get
    End Property

    <ComVisible(False)> _
    Public Sub SetFromBase(ByVal Src As AlcStatus)
        If Not Src Is Nothing Then
            MyBase.code = Src.code
            MyBase.label = Src.label
        Else
            ' Only the code is reset for a Nothing source, and any previous label is kept.
            MyBase.code = 0
        End If
    End Sub

End Class

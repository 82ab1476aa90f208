Imports System.Runtime.InteropServices
Imports ValtaZa.MessagingService

''' <summary>
''' Read-only COM view of the voicemail notification flags. Shadows hides the writable base members
''' from COM clients.
''' </summary>
<ComClass(NotifyOptions.ClassId, NotifyOptions.InterfaceId, NotifyOptions.EventsId)> _
<ComVisible(True)> _
Public Class NotifyOptions
    Inherits NotifyVoiceMailOptions

    ''' <summary>
    ''' ComClass takes these three constants as the class, interface and events GUIDs, so each must
    ''' stay a distinct GUID string.
    ''' </summary>
    Friend Const ClassId As String = "87576747-9DCC-4130-8189-6B39240F85E9"
    Friend Const InterfaceId As String = "28B66637-3688-4470-BEC0-5236DA7EAE36"
    Friend Const EventsId As String = "1F1348DA-F323-4024-A6FA-69F56AC51D5B"

    ''' <summary>
    ''' COM clients can create the class only through a public parameterless constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Each flag has only a getter, so COM clients can read it but not set it. .NET code holding a
    ''' NotifyVoiceMailOptions reference still reaches the writable base member.
    ''' </summary>
    Public Shadows ReadOnly Property notify() As Boolean
        Get
            Return MyBase.notify
        End Get
    End Property

    Public Shadows ReadOnly Property url() As Boolean
        Get
            Return MyBase.url
        End Get
    End Property

    Public Shadows ReadOnly Property attachment() As Boolean
        Get
            Return MyBase.attachment
        End Get
    End Property

    Public Shadows ReadOnly Property autodelete() As Boolean
        Get
            Return MyBase.autodelete
        End Get
    End Property

    <ComVisible(False)> _
    Public Sub GetBase(ByRef Dest As NotifyVoiceMailOptions)
        Dest.attachment = Me.attachment
        Dest.autodelete = Me.autodelete
        Dest.notify = Me.notify
        Dest.url = Me.url
    End Sub

End Class

Imports System.Runtime.InteropServices
Imports ValtaZa.MessagingService

''' <summary>
''' COM wrapper for a recording destination. The Shadows properties give the base fields Pascal-case
''' names that COM clients can read and set.
''' </summary>
<ComClass(RecordDestination.ClassId, RecordDestination.InterfaceId, RecordDestination.EventsId)> _
<ComVisible(True)> _
Public Class RecordDestination
    Inherits IMDestination

    ''' <summary>
    ''' ComClass takes these constants as the class, interface and events GUIDs, so each must stay a
    ''' distinct GUID string.
    ''' </summary>
    Friend Const ClassId As String = "A205DDA5-DF02-465b-9FCE-B3628F3FA5E1"
    Friend Const InterfaceId As String = "1E1DD72D-8225-40d6-A9CD-E177926FB5FF"
    Friend Const EventsId As String = "40D52FA2-0BE4-4382-AE20-EAA1AE15195D"

    ''' <summary>
    ''' Held only on this wrapper. GetBase does not copy it to the service destination.
    ''' </summary>
    Private _result As MailBoxItem.lanralinForwardResultCause

    ''' <summary>
    ''' COM creation needs this public parameterless constructor. All four address fields start with
    ''' whatever the base type gives them.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The getter and setter go straight to the base member. A value set through COM is the same
    ''' one GetBase later copies.
    ''' </summary>
    Public Shadows Property EmailAddress() As String
        Get
            Return MyBase.emailAddress
        End Get
        Set(ByVal value As String)
            MyBase.emailAddress = value
        End Set
    End Property

    Public Shadows Property Key() As String
        Get
            Return MyBase.key
        End Get
        Set(ByVal value As String)
            MyBase.key = value
        End Set
    End Property

    Public Shadows Property MailboxNumber() As String
        Get
            Return MyBase.mailboxNumber
        End Get
        Set(ByVal value As String)
            MyBase.mailboxNumber = value
        End Set
    End Property

    Public Shadows Property VpimAddress() As String
        Get
            Return MyBase.vpimAddress
        End Get
        Set(ByVal value As String)
            MyBase.vpimAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Until a caller sets it, Result holds the enum's zero value.
    ''' </summary>
    Public Property Result() As MailBoxItem.lanralinForwardResultCause
        Get
            Return _result
        End Get
        Set(ByVal value As MailBoxItem.lanralinForwardResultCause)
            _result = value
        End Set
    End Property

    ''' <summary>
    ''' ComVisible(False) hides this method from COM clients. Each value is read through the Shadows
    ''' properties, which return the base members, so Dest receives this object's current addresses.
    ''' Dest must not be Nothing, because it is written without a check.
    ''' </summary>
    <ComVisible(False)> _
    Public Sub GetBase(ByRef Dest As ValtaZa.MessagingService.IMDestination)
        Dest.emailAddress = Me.EmailAddress
        Dest.key = Me.Key
        Dest.mailboxNumber = Me.MailboxNumber
        Dest.vpimAddress = Me.VpimAddress
    End Sub

End Class

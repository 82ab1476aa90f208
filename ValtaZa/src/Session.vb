Option Explicit On 

Imports System.Runtime.InteropServices
Imports System.Threading
Imports AocCommon
Imports AocCS

''' <summary>
''' COM clients bind by these GUIDs, so changing them breaks existing registrations.
''' </summary>
<ComClass(Session.ClassId, Session.InterfaceId, Session.EventsId), ComVisible(True)> _
Public Class Session

#Region " Event Declarations "
    <DispId(1)> _
    Public Shadows Event SessionClosed()
    <DispId(2)> _
    Public Shadows Event SessionOpened()

    <DispId(3)> _
    Public Shadows Event AppSelected(ByRef menuSelected As String)
    <DispId(4)> _
    Public Shadows Event QueryClose()

#End Region

#Region " Sub-ordinate declarations "

    ''' <summary>
    ''' The enum GUID is fixed and member order sets the COM values 0, 1 and 2, so append new
    ''' members only.
    ''' </summary>
    <ComVisible(True), Guid("B57E583C-65AC-3F77-9CF5-136DB60410CA")> _
    Public Enum aocConnectModes
        Monitor
        MonitorPreferredApp
        MonitorOwner
    End Enum

    Friend Const ClassId As String = "7A6C164E-FBB4-40f1-9F7C-496443522E33"
    Friend Const InterfaceId As String = "10DD645D-458A-4d67-93A6-29E0805B42FD"
    Friend Const EventsId As String = "14E42639-85AE-440e-A673-77CEAC000068"

#End Region

#Region " Properties "

    Private mvarMode As aocConnectModes

    ''' <summary>
    ''' Created on first read. A release below 600 means no service state notifications are
    ''' expected. If the release query fails, the flag keeps its default.
    ''' </summary>
    <DispId(1)> _
    Public ReadOnly Property ExtensionItems() As ExtensionItems
        Get
            Try
                If mvarExtensionItems Is Nothing Then
                    mvarExtensionItems = New ExtensionItems
                    mvarExtensionItems.SessionEntryID = mvarEntryID
                    Dim oxoRelease As Integer
                    If m_CentralServices.GetOxoRelease(oxoRelease) = 0 Then
                        If oxoRelease < 600 Then
                            mvarExtensionItems.ExpectServiceStateNotification = False
                        Else
                            mvarExtensionItems.ExpectServiceStateNotification = True
                        End If
                    Else
                        MyGLog.Add(Assembly.ValtaZa, Severity.OSError, Category.AppError, "Failed to retrieve OXO Release, assuming no service state notification")
                    End If

                End If
            Catch ex As Exception
                MyGLog.Add(Assembly.ValtaZa, Severity.OSError, Category.AppError, ex.ToString)
            End Try
            Return mvarExtensionItems
        End Get
    End Property

    Private mvarExtensionItems As ExtensionItems
    Private mvarEntryID As String

#End Region

    '''<summary>This method is used to connect to call server
    '''Part of the session class, defined as dotnet class</summary>
    ''' <param name="Application">Application</param>
    ''' <param name="Mode">Mode</param>
    ''' <param name="AppPath">Application Path</param>
    ''' <returns>Boolean : true if success
    ''' false in case of error</returns>
    ''' <remarks>
    ''' Call context : called by client application
    ''' Pre-condition : none
    ''' Post condition : none 
    ''' </remarks>
    <DispId(2)> _
    Public Function Connect(ByRef Application As String, Optional ByRef Mode As aocConnectModes = aocConnectModes.Monitor, Optional ByRef AppPath As String = "") As Boolean

        ' Always returns True without using its arguments.
        Connect = True

    End Function

    '''<summary>This method is used to disconnect from call server
    '''Part of the session class, defined as dotnet class</summary>
    ''' <param name="ApplicationName">Application name</param>
    ''' <returns>Boolean : true if success
    ''' false in case of error</returns>
    ''' <remarks>
    ''' Call context : called by client application
    ''' Pre-condition : none
    ''' Post condition : none 
    ''' </remarks>
    <DispId(3)> _
    Public Function Disconnect(ByRef ApplicationName As String) As Boolean

        ' Returns True once the extensions are dropped, False on an exception. Dropping them makes
        ' the next ExtensionItems read rebuild them and recheck the release.
        MyGLog.Add(Assembly.ValtaZa, Severity.Trace, Category.Monitor, "Begin Function Session Disconnect")

        Try
            If mvarExtensionItems IsNot Nothing Then
                mvarExtensionItems.RemoveAll()
                mvarExtensionItems = Nothing
            End If
            Disconnect = True
        Catch ex As Exception
            MyGLog.Add(Assembly.ValtaZa, Severity.OSError, AocCommon.Category.AppError, ex.ToString)
        End Try

        MyGLog.Add(Assembly.ValtaZa, Severity.Trace, Category.Monitor, "End Function Session Disconnect")

    End Function

    <DispId(4)> _
    Public ReadOnly Property EntryID() As String
        Get
            EntryID = mvarEntryID
        End Get
    End Property

    Private m_CentralServices As CaocCentralServices
    ''' <summary>
    ''' Set this before ExtensionItems or Supervision is first read, since both capture it when
    ''' created.
    ''' </summary>
    <DispId(5)> _
    Public Property CentralServices() As AocCS.CaocCentralServices
        Get
            CentralServices = m_CentralServices
        End Get
        Set(ByVal Value As AocCS.CaocCentralServices)
            m_CentralServices = Value
        End Set
    End Property

#Region "Supervision"
    Private m_Supervision As Supervision.SupervisionManager
    <ComVisible(False)> _
    Public Shadows ReadOnly Property Supervision() As Supervision.SupervisionManager
        Get
            ' Created once and bound to the central services current at that time. Later
            ' assignments are not passed on.
            If m_Supervision Is Nothing Then
                m_Supervision = New Supervision.SupervisionManager
                m_Supervision.Session = Me
                m_Supervision.AocCentralServices = m_CentralServices
            End If
            Return m_Supervision
        End Get
    End Property
#End Region

    Sub Dispose()

        ' Drops the reference only, without the RemoveAll that Disconnect performs.
        mvarExtensionItems = Nothing

    End Sub

End Class

Imports AocCommon
Imports System.Xml.Serialization

''' <summary>
''' Represents definitions of MailBox Items such as attachments, service parameters, perions , properties, etc...
''' </summary>
''' <remarks></remarks>
<ComClass(MessagesManager.ClassId, MessagesManager.InterfaceId, MessagesManager.EventsId), _
System.Runtime.InteropServices.ComVisibleAttribute(True)> _
Public Class MessagesManager

    ''' <summary>
    ''' COM clients bind to these GUIDs, so changing them breaks clients that are already
    ''' registered.
    ''' </summary>
    Friend Const ClassId As String = "3ED7249C-C6D8-40cb-97F7-E059464C6A8C"
    Friend Const InterfaceId As String = "05E747EF-F9B4-4fae-A753-230D94FFB131"
    Friend Const EventsId As String = "3D4EBCC8-2900-4e37-BEF5-A36EFFE1EB75"

#Region "States Enum"
    <System.Runtime.InteropServices.GuidAttribute("06B8B20D-F0B8-35D0-8F62-86C1C4E29F91")> _
    <System.Runtime.InteropServices.ComVisibleAttribute(True)> _
    Public Enum aocMessageItemState
        ''' <summary>
        ''' Unlogged has the value 0, the enum default. Record and Hangup return it on failure
        ''' through Nothing.
        ''' </summary>
        Unlogged
        Logged
        Dial
        Session
        Play
        PlayPaused
        Callback
        Record
        RecordIdle
        RecordPaused
        PlayRecord
        PlayRecordPaused
    End Enum
#End Region

#Region "Delegates"
    Public Delegate Sub CapabilitiesEventHandler(ByRef cmd As MessagingService.IMCommands)
    Public Event Capabilities As CapabilitiesEventHandler

    Public Delegate Sub StateChangedEventHandler(ByRef state As aocMessageItemState)
    Public Event StateChanged As StateChangedEventHandler

#End Region

#Region "Properties"
    Private mvarAttachment As Attachment
    Public Property Attachment() As Attachment
        Get
            If mvarAttachment Is Nothing Then
                mvarAttachment = New Attachment
            End If
            Attachment = mvarAttachment
        End Get
        Set(ByVal vNewValue As Attachment)
            mvarAttachment = vNewValue
        End Set
    End Property

    Private WithEvents m_Session As XMLServices
    Private m_connectionStatus As Boolean = False
    Private m_VMPassword As String ' In order to login in case of reconnection
    Private m_VMNumber As String

    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property Session() As XMLServices
        Get
            Session = m_Session
        End Get
        Set(ByVal vNewValue As XMLServices)
            m_Session = vNewValue
        End Set
    End Property


    Private WithEvents _MailBoxItems As MailBoxItems

    Public ReadOnly Property MailBoxItems() As MailBoxItems

        Get
            If _MailBoxItems Is Nothing Then
                _MailBoxItems = New MailBoxItems
                _MailBoxItems.Attachment.Parent = Me
                ' Session is passed on only when the collection is first created. A Session
                ' assigned later does not reach an existing collection.
                _MailBoxItems.Session = Me.Session
            End If
            Return _MailBoxItems
        End Get

    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Login to a mailbox, 
    ''' </summary>
    ''' <param name="VMPassword">The Voice Mail password to the mailbox</param>
    ''' <param name="VMNumber">The phone number with the mailbox (including an area code)</param>
    ''' <remarks>&lt;SNIPPET:Messages&gt; &lt;FontSizeMax&gt;8&lt;/FontSizeMax&gt; 
    ''' &lt;CODE VB&gt;
    '''       Dim attach As valtaZa.Attachment
    '''       Dim mbitems As valtaZa.MailBoxItems
    '''       Dim mailbox As valtaZa.MessagesManager
    '''       mailbox = New valtaZa.MessagesManager 
    '''       mailbox.Session = as = New valtaZa.XMLServices ' as is XMLServiecs object that connected below
    '''       mailbox.Login(strMailBoxPassword, strMailBoxPhoneNumber)
    ''' &lt;/CODE&gt;
    ''' &lt;FontSizeNormal&gt;8&lt;/FontSizeNormal&gt; &lt;/SNIPPET&gt;
    ''' </remarks>
    <System.Runtime.InteropServices.DispId(3)> _
    Public Function Login(ByVal VMPassword As String, ByVal VMNumber As String)

        Try
            ' The credentials are stored before the call, so they are kept for the relogin
            ' even when this login fails.
            m_VMPassword = VMPassword
            m_VMNumber = VMNumber
            ' This result, until a Logout, decides whether a reconnect triggers a relogin;
            ' it is also what the caller gets back.
            m_connectionStatus = m_Session.MessagingLogin(VMPassword, VMNumber)
            Login = m_connectionStatus
        Catch ex As Exception
            MyGLog.Add(Assembly.General, Severity.Exeption, Category.Internal, "Login exception occur: " & ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' If disconnects from the mailbox and clears all items in the MailBoxItems collection, since after logouting those items can not be removed on the server
    ''' </summary>
    ''' <remarks>&lt;SNIPPET:Messages&gt; &lt;FontSizeMax&gt;8&lt;/FontSizeMax&gt; 
    ''' &lt;CODE VB&gt;
    '''       Dim attach As valtaZa.Attachment
    '''       Dim mbitems As valtaZa.MailBoxItems
    '''       Dim mailbox As valtaZa.MessagesManager
    '''       mailbox = New valtaZa.MessagesManager 
    '''       mailbox.Session = as = New valtaZa.XMLServices ' as is XMLServiecs object that connected below
    '''       mailbox.Logout()
    ''' &lt;/CODE&gt;
    ''' &lt;FontSizeNormal&gt;8&lt;/FontSizeNormal&gt; &lt;/SNIPPET&gt;
    ''' </remarks>
    <System.Runtime.InteropServices.DispId(4)> _
    Public Function Logout()
        Try
            ' A mailbox logged out stays out: no later PhoneEventSubscribed logs it in again.
            m_connectionStatus = False
            ' The server logout comes before the local clear. If it throws, the items are kept
            ' and nothing is cleared.
            m_Session.MessagingLogout()
            ' This runs only after the server logout succeeds. If the MailBoxItems property
            ' was never read, _MailBoxItems is Nothing, and the exception is logged without
            ' affecting the logout.
            _MailBoxItems.RemoveAllItems()
        Catch ex As Exception
            MyGLog.Add(Assembly.General, Severity.Exeption, Category.Internal, "Logout exception occur: " & ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' On a PhoneEventSubscribed event this logs out and logs in again with the stored
    ''' credentials, but only if the last login call returned True and no Logout came after it.
    ''' If that relogin throws, m_connectionStatus stays False as Logout left it.
    ''' </summary>
    Private Sub m_Session_PhoneEventSubscribed() Handles m_Session.PhoneEventSubscribed
        If m_connectionStatus = True Then
            Logout()
            Login(m_VMPassword, m_VMNumber)
        End If
    End Sub

    ''' <summary>
    ''' Records a message from the phone. 
    ''' </summary>
    ''' <param name="RecItem">An empty record item from which all its properties and attachment will be filled by the function.</param>
    ''' <returns>state of the operation</returns>
    ''' <remarks>&lt;SNIPPET:Messages&gt; &lt;FontSizeMax&gt;8&lt;/FontSizeMax&gt; 
    ''' &lt;CODE VB&gt;
    ''' Dim item As valtaZa.RecordItem
    ''' Dim attach As valtaZa.Attachment
    ''' Dim mailbox As valtaZa.MessagesManager = New valtaZa.MessagesManager 
    ''' Dim as as XMLServices
    ''' 
    ''' as = New XMLServices
    '''       mailbox.Session = as ' as is XMLServices object that connected below
    ''' 
    ''' item = New RecordItem
    ''' state = mailbox.Record(ref item)
    ''' &lt;/CODE&gt;
    ''' &lt;FontSizeNormal&gt;8&lt;/FontSizeNormal&gt; &lt;/SNIPPET&gt;
    ''' </remarks>
    <System.Runtime.InteropServices.DispId(5)> _
    Public Function Record(ByRef RecItem As RecordItem) As aocMessageItemState
        Dim ret As MessagingService.IMResult
        ' Nothing for an enum is 0, so any exception below returns Unlogged.
        Record = Nothing

        Try
            ret = m_Session.record()

            ' The caller's item is replaced, not filled in, which is why RecItem is ByRef. The
            ' new item is created only after record() returns without throwing.
            RecItem = New RecordItem
            RecItem.Session = Me.Session
            RecItem.Attachment.Parent = Me

            ' If record() returned Nothing, this throws after RecItem was already replaced,
            ' and Unlogged is returned.
            Record = ret.state
        Catch ex As Exception
            MyGLog.Add(Assembly.General, Severity.Exeption, Category.Internal, "Record exception occur: " & ex.ToString)
        End Try
    End Function

    <System.Runtime.InteropServices.ComVisibleAttribute(True)> _
    <System.Runtime.InteropServices.GuidAttribute("B7C15D5E-7D2F-3102-84AE-354D2B76A819")> _
    Public Enum lanralinMailBoxMode
        ''' <summary>
        ''' Members take the values 0 to 3 in order. None (3) is what getMailBox reports when no
        ''' mode was read.
        ''' </summary>
        Simple
        Record
        Guest
        None
    End Enum

    <System.Runtime.InteropServices.DispId(6)> _
    Public Function getMailBox(ByRef MailboxNumber As Integer, ByRef mode As lanralinMailBoxMode) As MessagingResult
        Dim ret As ValtaZa.MessagingService.GetMailBoxResult
        Dim _ReturnedResult As New MessagingResult

        Try
            ' Preset so that mode is None when the call throws or returns Nothing.
            ' MailboxNumber is left unchanged in those cases.
            mode = lanralinMailBoxMode.None
            ret = m_Session.getMailBox()
            If Not ret Is Nothing Then
                MailboxNumber = ret.mbxNumber
                mode = ret.mode
                _ReturnedResult.SetFromBase(ret.status)
            End If
        Catch ex As Exception
            MyGLog.Add(Assembly.General, Severity.Exeption, Category.Internal, "getMailBox exception occur: " & ex.ToString)
        End Try

        ' On failure this is the default-constructed result, with no status set from the
        ' service.
        Return _ReturnedResult
    End Function

    <System.Runtime.InteropServices.DispId(7)> _
    Public Function setMailBox(ByVal mode As lanralinMailBoxMode) As MessagingResult
        Dim ret As MessagingService.AlcStatus = Nothing
        Try
            ret = m_Session.setMailBox(mode)
        Catch ex As Exception
            MyGLog.Add(Assembly.General, Severity.Exeption, Category.Internal, "setMailBox exception occur: " & ex.ToString)
        End Try

        ' After an exception ret is still Nothing when it is passed here.
        Return New MessagingResult(ret)
    End Function

    <System.Runtime.InteropServices.DispId(8)> _
    Public Function NotifyVoiceMail(ByVal eMailAddress As String, ByVal options As NotifyOptions) As MessagingResult
        Dim ret As MessagingService.AlcStatus = Nothing
        Dim _options As New MessagingService.NotifyVoiceMailOptions
        Try
            ' If options is Nothing, this throws and no notification request is sent.
            options.GetBase(_options)
            ret = m_Session.notifyVoiceMail(eMailAddress, _options)
        Catch ex As Exception
            MyGLog.Add(Assembly.General, Severity.Exeption, Category.Internal, "notifyVoiceMail exception occur: " & ex.ToString)
        End Try

        Return New MessagingResult(ret)
    End Function

    Private Sub OnMailBoxState(ByVal EvtMailBoxState As ValtaZa.MessagingService.MailBoxStateEvent) Handles m_Session.OnMailBoxState
        ' The event is raised before the log line, so an exception from a handler propagates
        ' and the state change is not logged.
        RaiseEvent StateChanged(EvtMailBoxState.mailboxState)
        MyGLog.Add(Assembly.General, Severity.Info, Category.External, "Global State Change, Current State: " & EvtMailBoxState.mailboxState.ToString())
    End Sub

    <System.Runtime.InteropServices.DispId(9)> _
    Public Function Hangup() As aocMessageItemState
        Dim ret As MessagingService.IMResult = Nothing

        Try
            ret = m_Session.hangup()

        Catch ex As Exception
            MyGLog.Add(Assembly.General, Severity.Exeption, Category.Internal, "hangup exception occur: " & ex.ToString)
        End Try

        ' ret is Nothing after an exception, and Return Nothing yields Unlogged (0).
        If ret Is Nothing Then
            Return Nothing
        End If
        Return ret.state

    End Function
#End Region


End Class

' Wraps one mailbox message header as a COM-visible object and sends playback, callback, forward
' and read-status requests for it through an XMLServices session. Most read-only properties read
' straight from the header held in MsgHeader, and Urls, Play, Callback, Forward, ForwardNoHeader
' and ChangeReadStatus look up its msgId, so Session and MsgHeader should be assigned before these
' are used. Every playback or forward command casts the state returned by the session into State.
' The State setter raises StateChanged only when the value differs. Each command logs and swallows
' exceptions, so callers get the last known State back instead of an error.
Imports System.Runtime.InteropServices

<ComClass(MailBoxItem.ClassId, MailBoxItem.InterfaceId, MailBoxItem.EventsId)> _
Public Class MailBoxItem

    Friend Const ClassId As String = "1346D48C-8709-4b29-A6C6-EA3FC40BF52E"
    Friend Const InterfaceId As String = "FC1E927E-6BB4-49f9-A67C-C546806BD1B5"
    Friend Const EventsId As String = "E03E0A8A-5CE4-47af-9631-73DBE1CD7756"

    ''' <summary>
    ''' Forward outcome per destination, filled by ForwardNoHeader by casting the server's integer
    ''' cause, so the numeric values must stay aligned with that cause.
    ''' </summary>
    Public Enum lanralinForwardResultCause As Integer
        DND = 0
        Full = 1
        Unknown = 2
        SMTP = 3
        Duplicate = 4
        Other = 5
        [Partial] = 6
        Ok = 7
    End Enum

    ''' <summary>
    ''' Cast directly from the header's integer type in the Type property, so the order of members
    ''' must match the server's numbering.
    ''' </summary>
    Public Enum aocMessageType As Integer
        Voice = 0
        Fax = 1
        Email = 2
        RecordOnLine = 3
        Text = 4
    End Enum

    ''' <summary>
    ''' Raised only by the State setter, and only when the new state differs from the stored one.
    ''' </summary>
    <DispId(1)> Public Event StateChanged(ByRef state As MessagesManager.aocMessageItemState)
    ''' <summary>
    ''' Raised only by the MsgHeader setter when an existing header is replaced by one whose unRead
    ''' flag differs.
    ''' </summary>
    <DispId(2)> Public Event ReadStatusChanged(ByRef sender As MailBoxItem, ByVal status As Boolean)

    ''' <summary>
    ''' Every command member calls into this session, and it must be set through Session first.
    ''' </summary>
    Private WithEvents m_Session As XMLServices

    Private mvarAttachment As Attachment
    Private _MsgHeader As MessagingService.IMMsgHeader
    Private _MsgId As String
    Private _Caller As String
    Private _CallerNb As String
    Private _Type As aocMessageType
    Private _UnRead As Boolean
    Private _Date As DateTime
    Private _Duration As Integer
    Private _CallId As Integer
    Private _External As Boolean
    Private _Url As String()
    Private _Callable As Boolean
    Private _Forwardable As Boolean
    Private _ReplyAllowed As Boolean
    Private _state As MessagesManager.aocMessageItemState

    Public Sub New()
        Initialize()
    End Sub

    Private Sub Initialize()
    End Sub

    <DispId(1)> _
    Public Property Attachment() As Attachment
        Get
            ' Created lazily, so the getter never returns Nothing unless Nothing was assigned
            ' through the setter.
            If mvarAttachment Is Nothing Then
                mvarAttachment = New Attachment
            End If
            Return mvarAttachment
        End Get
        Set(ByVal value As Attachment)
            mvarAttachment = value
        End Set
    End Property

    <ComVisible(False)> _
    Public Property Session() As XMLServices
        Get
            Return m_Session
        End Get
        Set(ByVal value As XMLServices)
            m_Session = value
        End Set
    End Property

    Friend Property MsgHeader() As MessagingService.IMMsgHeader
        Get
            Return _MsgHeader
        End Get
        Set(ByVal value As MessagingService.IMMsgHeader)
            ' The check needs both an old and a new header, so the first assignment never raises
            ' ReadStatusChanged. The unRead flag is copied onto the old header object before it is
            ' replaced, so anyone still holding the old header sees the new flag.
            If Not _MsgHeader Is Nothing And Not value Is Nothing AndAlso _MsgHeader.unRead <> value.unRead Then
                _MsgHeader.unRead = value.unRead
                RaiseEvent ReadStatusChanged(Me, value.unRead)
                Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "MailBoxItem MsgId: " & MsgId & " Status Updated")
            End If
            _MsgHeader = value
        End Set
    End Property

    <DispId(2)> _
    Public ReadOnly Property MsgId() As String
        Get
            ' This and the other header-backed getters read _MsgHeader directly, so they need
            ' MsgHeader to be assigned first or they raise a NullReferenceException.
            Return _MsgHeader.msgId
        End Get
    End Property

    <DispId(3)> _
    Public ReadOnly Property Caller() As String
        Get
            Return _MsgHeader.name
        End Get
    End Property

    <DispId(4)> _
    Public ReadOnly Property CallerNb() As String
        Get
            Return _MsgHeader.from
        End Get
    End Property

    <DispId(5)> _
    Public ReadOnly Property Type() As aocMessageType
        Get
            Return CType(_MsgHeader.type, aocMessageType)
        End Get
    End Property

    <DispId(6)> _
    Public ReadOnly Property UnRead() As Boolean
        Get
            Return _MsgHeader.unRead
        End Get
    End Property

    <DispId(7)> _
    Public ReadOnly Property MsgDate() As DateTime
        Get
            ' The header date is converted to local time only when the runtime's major version is
            ' 2 or higher. On older runtimes it is returned unchanged.
            Dim msgTime As DateTime = _MsgHeader.date
            If Environment.Version.Major >= 2 Then
                msgTime = msgTime.ToLocalTime()
            End If
            Return msgTime
        End Get
    End Property

    <DispId(8)> _
    Public ReadOnly Property Duration() As Integer
        Get
            Return _MsgHeader.length
        End Get
    End Property

    <DispId(9)> _
    Public ReadOnly Property CallId() As Integer
        Get
            ' Fixed at 0, whatever the header holds.
            Return 0
        End Get
    End Property

    <DispId(10)> _
    Public ReadOnly Property External() As Boolean
        Get
            ' Fixed at False, whatever the header holds.
            Return False
        End Get
    End Property

    <DispId(11)> _
    Public ReadOnly Property Urls() As String()
        Get
            ' Stays Nothing when no header or msgId is set, or when the session call fails,
            ' because the exception is only logged.
            Dim urlList As String() = Nothing
            Try
                If Not MsgHeader Is Nothing AndAlso Not MsgHeader.msgId Is Nothing Then
                    urlList = m_Session.getMessageUrl(MsgHeader.msgId)
                End If
            Catch ex As Exception
                Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Url exception occur: " & ex.ToString())
            End Try
            Return urlList
        End Get
    End Property

    <DispId(12)> _
    Public Function GetUrl() As String
        Dim urlList As String() = Urls
        ' Treats a Nothing result and an empty array the same way and returns Nothing for both, so
        ' callers only need one check.
        If urlList Is Nothing OrElse urlList.Length = 0 Then
            Return Nothing
        End If
        Return urlList(0)
    End Function

    <DispId(13)> _
    Public ReadOnly Property Callable() As Boolean
        Get
            Return _MsgHeader.callable
        End Get
    End Property

    <DispId(14)> _
    Public ReadOnly Property Forwardable() As Boolean
        Get
            Return _MsgHeader.forwardable
        End Get
    End Property

    <DispId(15)> _
    Public ReadOnly Property ReplyAllowed() As Boolean
        Get
            Return _MsgHeader.replyAllowed
        End Get
    End Property

    <DispId(16)> _
    Public Property State() As MessagesManager.aocMessageItemState
        Get
            Return _state
        End Get
        Set(ByVal value As MessagesManager.aocMessageItemState)
            ' Assigning the same state again raises no event.
            If _state <> value Then
                _state = value
                RaiseEvent StateChanged(value)
            End If
        End Set
    End Property

    <DispId(17)> _
    Public Function Play(Optional ByRef Position As Integer = 0) As MessagesManager.aocMessageItemState
        Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "Begin Function Play")
        Dim result As MessagingService.IMPlayResult = Nothing
        ' If there is no header or msgId, or the call throws, State is not touched and the
        ' previous state is returned.
        Try
            If Not MsgHeader Is Nothing AndAlso Not MsgHeader.msgId Is Nothing Then
                result = m_Session.play(MsgHeader.msgId)
                State = CType(result.state, MessagesManager.aocMessageItemState)
                ' Position works as an opt-in flag: the server position is written back only when
                ' the caller passes a nonzero value. For example, passing 1 when the result
                ' position is 42 returns 42 in Position, while passing 0 leaves it at 0.
                If Position <> 0 Then
                    Position = result.position
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Play exception occur: " & ex.ToString())
        End Try
        Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Information, AocCommon.Category.Trace, "End Function Play")
        Return State
    End Function

    <DispId(18)> _
    Public Function [Stop]() As MessagesManager.aocMessageItemState
        Dim result As MessagingService.IMResult = Nothing
        Try
            ' Unlike Play, no msgId is sent, so the request applies to whatever the session is
            ' playing, and it needs no header.
            result = m_Session.stop()
            State = CType(result.state, MessagesManager.aocMessageItemState)
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Stop exception occur: " & ex.ToString())
        End Try
        Return State
    End Function

    <DispId(19)> _
    Public Function Pause(Optional ByRef Position As Integer = 0) As MessagesManager.aocMessageItemState
        Dim result As MessagingService.IMPauseResult = Nothing
        Try
            ' Like Stop, this needs no header. Position is written back only when the caller
            ' passes a nonzero value.
            result = m_Session.pause()
            State = CType(result.state, MessagesManager.aocMessageItemState)
            If Position <> 0 Then
                Position = result.position
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Pause exception occur: " & ex.ToString())
        End Try
        Return State
    End Function

    <DispId(20)> _
    Public Function Fastforward(Optional ByRef Position As Integer = 0) As MessagesManager.aocMessageItemState
        Dim result As MessagingService.IMFastForwardResult = Nothing
        Try
            ' Same pattern as Pause: no msgId is sent, and Position is updated only when it was
            ' passed nonzero.
            result = m_Session.fastforward()
            State = CType(result.state, MessagesManager.aocMessageItemState)
            If Position <> 0 Then
                Position = result.position
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Fastforward exception occur: " & ex.ToString())
        End Try
        Return State
    End Function

    <DispId(21)> _
    Public Function Fastbackward(Optional ByRef Position As Integer = 0) As MessagesManager.aocMessageItemState
        Dim result As MessagingService.IMFastBackwardResult = Nothing
        Try
            ' Same pattern as Pause: no msgId is sent, and Position is updated only when it was
            ' passed nonzero.
            result = m_Session.fastbackward()
            State = CType(result.state, MessagesManager.aocMessageItemState)
            If Position <> 0 Then
                Position = result.position
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Fastbackward exception occur: " & ex.ToString())
        End Try
        Return State
    End Function

    <DispId(22)> _
    Public Function Callback() As MessagesManager.aocMessageItemState
        Dim result As MessagingService.IMResult = Nothing
        Try
            If Not MsgHeader Is Nothing AndAlso Not MsgHeader.msgId Is Nothing Then
                ' Passes an empty string and False with the msgId, and the state in the result
                ' drives State as in Play.
                result = m_Session.callback("", MsgHeader.msgId, False)
                State = CType(result.state, MessagesManager.aocMessageItemState)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Record exception occur: " & ex.ToString())
        End Try
        Return State
    End Function

    <DispId(23)> _
    Public Function Forward(ByRef RecItem As RecordItem) As MessagesManager.aocMessageItemState
        Try
            If Not MsgHeader Is Nothing AndAlso Not MsgHeader.msgId Is Nothing Then
                ' RecItem is replaced only after the forward call returns. If that call throws,
                ' the caller's RecItem is left unchanged.
                Dim result As MessagingService.IMResult = m_Session.forward("", MsgHeader.msgId)
                RecItem = New RecordItem
                RecItem.Session = Me.Session
                ' Links the new record back to this message through its attachment, so it can
                ' refer to the item being forwarded.
                RecItem.Attachment.Parent = Me
                State = CType(result.state, MessagesManager.aocMessageItemState)
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "Forward exception occur: " & ex.ToString())
        End Try
        Return State
    End Function

    <DispId(24)> _
    Public Function ForwardNoHeader(ByRef pDestinations As RecordDestination()) As MessagesManager.aocMessageItemState
        Dim result As MessagingService.IMForwardNoHeaderResult = Nothing
        Dim dest As RecordDestination
        Dim resultItem As MessagingService.IMForwardNoHeaderResultItem
        Dim index As Integer
        ' A VB array bound is its upper index, so this array has one more slot than pDestinations.
        ' Any slot not filled in the loop below stays Nothing.
        Dim destinations(pDestinations.GetLength(0)) As MessagingService.IMDestination
        index = 0
        Dim headers As MessagingService.IMSendHeaders
        Try
            If Not MsgHeader Is Nothing AndAlso Not MsgHeader.msgId Is Nothing Then
                For Each dest In pDestinations
                    ' Nothing entries are skipped without advancing index, so the converted
                    ' destinations are packed from slot 0 onward.
                    If Not dest Is Nothing Then
                        destinations(index) = New MessagingService.IMDestination
                        dest.GetBase(destinations(index))
                        index = index + 1
                    End If
                Next
                headers = New MessagingService.IMSendHeaders
                ' Forwards with no read receipt and at normal priority.
                headers.readReceipt = False
                headers.priority = MessagingService.IMMsgPriority.NORMAL
                result = m_Session.forwardNoHeader(MsgHeader.msgId, destinations, headers)
                State = CType(result.state, MessagesManager.aocMessageItemState)
                ' Every non-Nothing destination is first marked Ok. Only destinations that the
                ' server lists afterwards get a different cause.
                For Each dest In pDestinations
                    If Not dest Is Nothing Then
                        dest.Result = lanralinForwardResultCause.Ok
                    End If
                Next
                If Not result.destinations Is Nothing Then
                    For Each dest In pDestinations
                        If Not dest Is Nothing Then
                            For Each resultItem In result.destinations
                                ' Destinations are matched by comparing the result key with
                                ' MailboxNumber, and the first match wins. For example, with
                                ' destinations 100 and 200 and a single result item with key 200
                                ' and cause 1, 100 stays Ok and 200 becomes Full.
                                If resultItem.key = dest.MailboxNumber Then
                                    dest.Result = CType(resultItem.cause, lanralinForwardResultCause)
                                    Exit For
                                End If
                            Next
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "ForwardNoHeader exception occur: " & ex.ToString())
        End Try
        Return State
    End Function

    <DispId(25)> _
    Public Function ChangeReadStatus(ByVal newUnreadState As Boolean) As MessagingResult
        Dim status As MessagingService.AlcStatus = Nothing
        Try
            If Not MsgHeader Is Nothing AndAlso Not MsgHeader.msgId Is Nothing Then
                ' True asks the server to mark the message new (unread), and False asks it to mark
                ' the message read.
                If newUnreadState Then
                    status = m_Session.modifyVoiceMail(MsgHeader.msgId, MessagingService.ChangeVoiceMailState.[new])
                Else
                    status = m_Session.modifyVoiceMail(MsgHeader.msgId, MessagingService.ChangeVoiceMailState.read)
                End If
            End If
        Catch ex As Exception
            Log_const.MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.Error, AocCommon.Category.Exception, "modifyVoiceMail exception occur: " & ex.ToString())
        End Try
        ' Always returns a MessagingResult. It wraps a Nothing status when no header was set or
        ' the call failed.
        Return New MessagingResult(status)
    End Function

End Class

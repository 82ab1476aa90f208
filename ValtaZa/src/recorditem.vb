' Represents one recorded message item exposed to COM clients and drives a messaging session for
' draft, append, cancel, play, pause, stop and send operations. Each operation calls the matching
' method on the XMLServices object held in Session, copies the returned state into State, and
' returns it. Failures, including an unset session or a Nothing result, are logged and swallowed,
' so callers get the last known State instead of an exception. The constructor fills default
' message headers, which Send passes to the service along with the destinations.
Option Explicit On

Imports System.Runtime.InteropServices

Imports AocCommon.Telephony
Imports AocCommon

<ComClass(RecordItem.ClassId, RecordItem.InterfaceId, RecordItem.EventsId)> _
Public Class RecordItem

    ''' <summary>
    ''' COM clients bind to these class, interface and event identifiers, so they must stay fixed
    ''' once registered.
    ''' </summary>
    Friend Const ClassId As String = "649A7E6A-83D8-4a37-A1D2-0AAFF76A8946"
    Friend Const InterfaceId As String = "9A3C62CA-7E03-4a99-A62D-AD6231882AA4"
    Friend Const EventsId As String = "9150A533-A392-42bd-BE6A-7E660435FD5F"

    Private WithEvents m_Session As XMLServices


    Private mvarAttachment As Attachment

    Private _state As MessagesManager.aocMessageItemState
    Private _DraftUrls() As String
    <ComVisible(False)> _
    Public ReadOnly Property DraftUrls() As String()
        Get
            Dim DraftResult As ValtaZa.MessagingService.IMGetResult = Nothing
            Try
                DraftResult = m_Session.getDraftUrl()

                ' The service state is cast by numeric value into the local state enum.
                State = CType(DraftResult.state, MessagesManager.aocMessageItemState)

            Catch ex As Exception
                MyGLog.Add(Assembly.Dial, Severity.Error, Category.telephony, "DraftUrl exception occur: " & ex.ToString)
            End Try
            If DraftResult Is Nothing Then
                Return Nothing
            End If
            Return DraftResult.urls
        End Get
    End Property

    Public Property Attachment() As Attachment
        Get
            ' Created on first read, so the getter does not return Nothing, even after Nothing was
            ' assigned through the setter.
            If mvarAttachment Is Nothing Then
                mvarAttachment = New Attachment
            End If

            Attachment = mvarAttachment
        End Get
        Set(ByVal value As Attachment)
            mvarAttachment = value
        End Set
    End Property

#Region "Session property"

    <ComVisible(False)> _
    Public Property Session() As XMLServices
        Get
            Return m_Session
        End Get
        Set(ByVal Value As XMLServices)
            m_Session = Value
        End Set
    End Property

#End Region

    Public Property State() As MessagesManager.aocMessageItemState
        Get
            State = _state
        End Get
        Set(ByVal Value As MessagesManager.aocMessageItemState)
            If _state <> Value Then
                _state = Value
            End If
        End Set
    End Property

    Public Function Append() As MessagesManager.aocMessageItemState
        Dim AppendResult As ValtaZa.MessagingService.IMResult = Nothing
        Try
            ' If Session is not set or the service returns Nothing, the exception is caught and
            ' State keeps its previous value, which is then returned.
            AppendResult = m_Session.append
            State = CType(AppendResult.state, MessagesManager.aocMessageItemState)
        Catch ex As Exception
            MyGLog.Add(Assembly.Dial, Severity.Error, Category.telephony, "Append exception occur: " & ex.ToString)
        End Try
        Return State
    End Function


    Public Function Cancel() As MessagesManager.aocMessageItemState
        Dim CancelResult As ValtaZa.MessagingService.IMResult = Nothing
        Try
            CancelResult = m_Session.cancel
            State = CType(CancelResult.state, MessagesManager.aocMessageItemState)
        Catch ex As Exception
            MyGLog.Add(Assembly.Dial, Severity.Error, Category.telephony, "Cancel exception occur: " & ex.ToString)
        End Try
        Return State
    End Function

    ''' <summary>
    ''' Position is written only when the play call succeeds. Otherwise the caller's value is left
    ''' as passed.
    ''' </summary>
    Public Function Play(Optional ByRef Position As Integer = 0) As MessagesManager.aocMessageItemState
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.trace, "Begin Function Play")

        Dim PlayResult As ValtaZa.MessagingService.IMPlayResult = Nothing
        Try
            If MsgHeader IsNot Nothing Then
                PlayResult = m_Session.play("")
                State = CType(PlayResult.state, MessagesManager.aocMessageItemState)
                Position = PlayResult.position
            End If

        Catch ex As Exception
            MyGLog.Add(Assembly.Dial, Severity.Error, Category.telephony, "Play exception occur: " & ex.ToString)
        End Try
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.trace, "End Function Play")
        Return State
    End Function

    Public Function [Stop]() As MessagesManager.aocMessageItemState
        Dim StopResult As ValtaZa.MessagingService.IMResult = Nothing
        Try
            StopResult = m_Session.stop
            State = CType(StopResult.state, MessagesManager.aocMessageItemState)

        Catch ex As Exception
            MyGLog.Add(Assembly.Dial, Severity.Error, Category.telephony, "Stop exception occur: " & ex.ToString)
        End Try
        Return State
    End Function

    Public Function Pause(Optional ByRef Position As Integer = 0) As MessagesManager.aocMessageItemState
        Dim PauseResult As ValtaZa.MessagingService.IMPauseResult = Nothing
        Try
            PauseResult = m_Session.pause
            State = CType(PauseResult.state, MessagesManager.aocMessageItemState)
            ' As in Play, Position changes only when the pause call succeeds.
            Position = PauseResult.position
        Catch ex As Exception
            MyGLog.Add(Assembly.Dial, Severity.Error, Category.telephony, "Pause exception occur: " & ex.ToString)
        End Try
        Return State
    End Function

    ''' <summary>
    ''' Records that are Nothing are skipped. Send results are written back into the caller's
    ''' records through their Result property.
    ''' </summary>
    Public Function Send(ByRef pDestinations() As RecordDestination) As MessagesManager.aocMessageItemState
        Dim SendResult As ValtaZa.MessagingService.IMSendResult = Nothing
        ' pDestinations must not be Nothing. It is read here, outside the Try, so that exception
        ' reaches the caller.
        Dim IMDestinations(pDestinations.GetLength(0)) As ValtaZa.MessagingService.IMDestination
        Dim i As Integer
        Dim DestinationRecord As RecordDestination

        i = 0
        Try


            ' Non-null records are packed from index 0, and slots that are not filled stay Nothing
            ' in the array sent to the service.
            For Each DestinationRecord In pDestinations
                If DestinationRecord IsNot Nothing Then
                    IMDestinations(i) = New ValtaZa.MessagingService.IMDestination
                    DestinationRecord.GetBase(IMDestinations(i))
                    i = i + 1
                End If
            Next
            ' Sends the _MsgHeader field itself, as set up by Initialize or by the MsgHeader
            ' setter.
            SendResult = m_Session.send(IMDestinations, _MsgHeader)
            ' A Nothing result throws here and is logged, leaving every record's Result untouched.
            State = CType(SendResult.state, MessagesManager.aocMessageItemState)

            'Unused results returned in send destination structure cases
            i = 0

            'Update status associated to each destination
            For Each DestinationRecord In pDestinations
                ' Every non-null record is first marked Ok, and the loop below overrides only
                ' those named in the result. Example: records for mailboxes 100, 200 and 300, with
                ' a result listing only key 200, leave 100 and 300 Ok and give 200 the returned
                ' cause.
                If DestinationRecord IsNot Nothing Then
                    DestinationRecord.Result = MailBoxItem.lanralinForwardResultCause.Ok
                End If
            Next

            If SendResult.destinations IsNot Nothing Then 'can be null if all sends were OK
                For Each DestinationRecord In pDestinations
                    If DestinationRecord IsNot Nothing Then
                        For Each ResultItem As MessagingService.IMSendResultItem In SendResult.destinations
                            ' Keys are matched against MailboxNumber, and the first match wins.
                            If ResultItem.key = DestinationRecord.MailboxNumber Then
                                DestinationRecord.Result = CType(ResultItem.cause, MailBoxItem.lanralinForwardResultCause)
                                Exit For
                            End If
                        Next
                    End If
                Next
                ' Leaves the Try block; with no statements after it, this has the same effect as
                ' falling through.
                Exit Try
            End If
        Catch ex As Exception
            MyGLog.Add(Assembly.Dial, Severity.Error, Category.telephony, "Send exception occur: " & ex.ToString)
        End Try
        Return State
    End Function

    <ComVisible(False)> _
    Public Property MsgHeader() As ValtaZa.MessagingService.IMSendHeaders
        Get
            ' The header object is created on first access, so the getter does not return Nothing.
            If _MsgHeader Is Nothing Then
                _MsgHeader = New ValtaZa.MessagingService.IMSendHeaders()
            End If
            Return _MsgHeader
        End Get
        Set(ByVal value As ValtaZa.MessagingService.IMSendHeaders)
            _MsgHeader = value
        End Set
    End Property
    Private _MsgHeader As ValtaZa.MessagingService.IMSendHeaders

    ''' <summary>
    ''' Goes through the MsgHeader property, so the header object is created on first use before its
    ''' fields are set.
    ''' </summary>
    Private Sub Initialize()
        'Initialize fields with default ones given by Xml doc.
        MsgHeader.priority = MessagingService.IMMsgPriority.NORMAL
        MsgHeader.readReceipt = False
        MsgHeader.sensitivity = MessagingService.IMMsgSensitivity.PUBLIC
        MsgHeader.subject = ""
    End Sub

    ''' <summary>
    ''' Constructor initializes message headers with default values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Defaults are set at construction, so Send has complete headers even if the caller sets
        ' none.
        Me.Initialize()
    End Sub

End Class

' Keeps a keyed collection of mailbox items in step with the messages the session reports, and
' passes their changes on to COM clients as events. A mail notification from the session runs
' UpdateMailBoxItemList. It fetches up to 1000 headers, refreshes items it already holds
' (Modified), adds new ones (Added) and drops ones no longer listed (Deleted). Each added item is
' hooked to the collection's read-status handler, and removal unhooks it, so ReadStatusChanged is
' re-raised only for items still held. The delete methods only call the session, so items leave
' the local collection when a later refresh no longer lists their ids.
Imports System.Runtime.InteropServices
Imports AocCommon

<ComClass(MailBoxItems.ClassId, MailBoxItems.InterfaceId, MailBoxItems.EventsId), ComVisible(True)> _
Public Class MailBoxItems
    Implements System.Collections.IEnumerable

#Region "Event Declarations"

    ''' <summary>
    ''' Raised after the item is stored under its id and given its header, but before its
    ''' read-status handler is attached.
    ''' </summary>
    <DispId(1)> _
    Public Shadows Event Added(ByRef mbItem As MailBoxItem)
    ''' <summary>
    ''' Raised from OnMailBoxState with the session's mailbox state converted to
    ''' aocMessageItemState; the State property is not updated by it.
    ''' </summary>
    <DispId(5)> _
    Public Shadows Event MailBoxStateChanged(ByRef state As MessagesManager.aocMessageItemState)
    <DispId(3)> _
    Public Shadows Event Modified(ByRef mbItem As MailBoxItem)
    ''' <summary>
    ''' Carries only the id because the item has already left the collection when this is raised.
    ''' </summary>
    <DispId(2)> _
    Public Shadows Event Deleted(ByVal MsgId As String)
    ''' <summary>
    ''' Re-raised from the ReadStatusChanged event of each item held, through
    ''' OnReadStatusChangedHandler.
    ''' </summary>
    <DispId(4)> _
    Public Shadows Event ReadStatusChanged(ByRef mbItem As MailBoxItem, ByVal status As Boolean)

#End Region

#Region " Sub-ordinate declarations "

    ''' <summary>
    ''' These give the class, its default interface and its event interface fixed COM identities for
    ''' the ComClass attribute.
    ''' </summary>
    Friend Const ClassId As String = "6C6BC47A-1C4E-4fe2-A2B6-5BA353238347"
    Friend Const InterfaceId As String = "001BDBC8-44E7-4674-A963-79D08E2A2EF2"
    Friend Const EventsId As String = "69D991D4-3C29-4071-97D7-421B93702FD3"

#End Region

#Region "Properties"

    'local variable to hold collection
    Private mCol As Microsoft.VisualBasic.Collection

    ''' <summary>
    ''' Last count seen by Count, kept only so a trace line is written when the number changes.
    ''' </summary>
    Private mvarCount As Integer
    ''' <summary>
    ''' Created on first read of Attachment.
    ''' </summary>
    Private mvarAttachment As Attachment

#End Region

#Region " Class Constructor "
    Private Sub Initialize()
        ' Every other member reads mCol, so the constructor must create it first.
        mCol = New Microsoft.VisualBasic.Collection
    End Sub

    Public Sub New()
        MyBase.New()
        Call Initialize()
    End Sub
#End Region

#Region " Finalize "
    Private Sub Terminate()
        mCol = Nothing
    End Sub
#End Region

#Region " Enumeration Support "
    <ComVisible(False)> _
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Enumerates the stored MailBoxItem values, not their keys; ItemFromMsgId and
        ' UpdateMailBoxItemList both loop through this.
        Return mCol.GetEnumerator
    End Function
#End Region

    ''' <summary>
    ''' Accepts either a string key or a numeric position into the VB Collection, which counts
    ''' positions from 1.
    ''' </summary>
    Public ReadOnly Property Item(ByVal MsgId As Object) As MailBoxItem
        'used when referencing an element in the collection
        Get
            Dim msg As MailBoxItem = Nothing

            ' Spaces are stripped from string keys, so "12 34" looks up the key "1234".
            If MsgId.GetType Is GetType(System.String) Then
                MsgId = DirectCast(MsgId, String).Replace(" ", "")
            End If
            ' A failed lookup is logged and Nothing is returned, so callers must check for Nothing
            ' rather than catch.
            Try
                msg = DirectCast(mCol(MsgId), MailBoxItem)
            Catch ex As System.ArgumentException
                MyGLog.Add(Assembly.ValtaZa, Severity.OSError, Category.AppError, "MailBoxItems Item exception occur: " & ex.ToString)
            Catch ex As System.IndexOutOfRangeException
                MyGLog.Add(Assembly.ValtaZa, Severity.OSError, Category.AppError, "MailBoxItems Item exception occur: " & ex.ToString)
            Catch ex As System.Exception
                MyGLog.Add(Assembly.ValtaZa, Severity.OSError, Category.AppError, "MailBoxItems Item exception occur: " & ex.ToString)
            End Try

            Return msg
        End Get
    End Property

    ''' <summary>
    ''' Writes a trace line only when the count differs from the last read; for example, reads
    ''' giving 3, 3, then 4 log once, with 4.
    ''' </summary>
    Public ReadOnly Property Count() As Integer
        'used when retrieving the number of elements in the collection
        Get
            Dim cnt As Integer
            cnt = mCol.Count
            If mvarCount <> cnt Then
                mvarCount = cnt
                MyGLog.Add(Assembly.ValtaZa, Severity.Trace, AocCommon.Category.Monitor, "Timer Ext -> count = " & cnt & "(" & TimeOfDay & ")")
            End If
            Count = mCol.Count
        End Get
    End Property

    <System.Runtime.InteropServices.DispId(2)> _
    Public ReadOnly Property ItemByIndex(ByVal index As Integer) As MailBoxItem
        Get
            ' Unlike Item, a bad position is not caught here and reaches the caller.
            Return CType(mCol.Item(index), MailBoxItem)
        End Get
    End Property

    ''' <summary>
    ''' Looks the item up through Item, so a bad position is only logged and nothing is removed.
    ''' RemoveAllItems passes False to clear without raising Deleted.
    ''' </summary>
    Private Sub Remove(ByVal index As Integer, Optional ByVal bRaiseDeleted As Boolean = True)

        'used when removing an element from the collection

        Dim size As Short
        Dim mbItem As MailBoxItem = Me.Item(index)

        If Not mbItem Is Nothing Then

            ' Count is read after removal so that the new size is traced; the handler is then
            ' detached so the removed item no longer forwards read-status changes.
            mCol.Remove(index)
            size = CShort(Count())
            RemoveHandler mbItem.ReadStatusChanged, AddressOf OnReadStatusChangedHandler
            If bRaiseDeleted Then
                RaiseEvent Deleted(mbItem.MsgId)
            End If
            MyGLog.Add(Assembly.ValtaZa, Severity.Trace, AocCommon.Category.Monitor, "MailBoxItem MsgId: " & mbItem.MsgId & " Removed")

            mbItem = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Finds the item by exact MsgId, then removes it by key, so the item's MsgId must match the
    ''' key it was added under. Deleted is always raised here.
    ''' </summary>
    Private Sub Remove(ByVal MsgId As String)

        'used when removing an element from the collection

        Dim size As Short
        Dim mbItem As MailBoxItem = Me.ItemFromMsgId(MsgId)

        If Not mbItem Is Nothing Then

            mCol.Remove(MsgId)
            size = CShort(Count())
            RemoveHandler mbItem.ReadStatusChanged, AddressOf OnReadStatusChangedHandler
            RaiseEvent Deleted(mbItem.MsgId)
            MyGLog.Add(Assembly.ValtaZa, Severity.Trace, AocCommon.Category.Monitor, "MailBoxItem MsgId: " & mbItem.MsgId & " Removed")

            mbItem = Nothing

        End If

    End Sub

    <System.Runtime.InteropServices.DispId(9)> _
    Public Sub RemoveAllItems()

        Try
            ' Always removes position 1 until the collection is empty; with 3 items that is three
            ' calls, each shifting the rest down.
            Do While mCol.Count <> 0
                Call Remove(1, False)
            Loop
        Catch ex As System.IndexOutOfRangeException
            MyGLog.Add(Assembly.ValtaZa, Severity.Trace, AocCommon.Category.Monitor, "MailBoxItems collection empty")
        Catch ex As System.Exception
            MyGLog.Add(Assembly.ValtaZa, Severity.OSError, AocCommon.Category.AppError, "MailBoxItems::RemoveAllItems exception occur: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Stores the item keyed by the header's msgId. A duplicate key makes Collection.Add throw,
    ''' which is not caught here, so callers add only ids that ItemFromMsgId did not find. With a
    ''' Nothing header, an unstored item is returned and no event is raised.
    ''' </summary>
    Private Function Add(ByVal msgHeader As ValtaZa.MessagingService.IMMsgHeader) As MailBoxItem

        Dim mbItem As New MailBoxItem()

        'set the properties passed into the method
        mbItem.Session = Me.Session

        If Not msgHeader Is Nothing Then
            ' The item is stored before its header is set, so if the key is rejected the header is
            ' never assigned.
            mCol.Add(mbItem, msgHeader.msgId,  , )

            mbItem.MsgHeader = msgHeader
            mbItem.Attachment.Parent = Me
            ' Added is raised before the handler is attached, so read-status changes made inside
            ' an Added handler are not forwarded.
            RaiseEvent Added(mbItem)
            AddHandler mbItem.ReadStatusChanged, AddressOf OnReadStatusChangedHandler
            MyGLog.Add(Assembly.ValtaZa, Severity.Trace, AocCommon.Category.Monitor, "New MailBoxItem Added, MsgId: " & msgHeader.msgId)
        End If

        Return mbItem

    End Function

    ''' <summary>
    ''' Created on first read if none was set.
    ''' </summary>
    <ComVisible(False)> _
    Public Property Attachment() As Attachment
        Get
            If mvarAttachment Is Nothing Then
                mvarAttachment = New Attachment
            End If
            Attachment = mvarAttachment
        End Get
        Set(ByVal Value As Attachment)
            mvarAttachment = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning this rebinds the WithEvents field, so OnMailNotif and OnMailBoxState then follow
    ''' the new session. It must be set before items are added, since Add copies it into each one.
    ''' </summary>
    <ComVisible(False)> _
    Public Property Session() As XMLServices
        Get
            Session = m_Session
        End Get
        Set(ByVal Value As XMLServices)
            m_Session = Value
        End Set
    End Property

    Private WithEvents m_Session As XMLServices

    ''' <summary>
    ''' Held only for clients; nothing shown here changes it, and setting it raises no event.
    ''' </summary>
    Private _state As MessagesManager.aocMessageItemState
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

    ''' <summary>
    ''' A linear, case-sensitive scan; unlike Item it does not strip spaces. Returns Nothing when no
    ''' item matches.
    ''' </summary>
    <System.Runtime.InteropServices.DispId(3)> _
    Public Function ItemFromMsgId(ByVal msgId As String) As MailBoxItem
        For Each mailItem As MailBoxItem In Me
            If mailItem IsNot Nothing AndAlso mailItem.MsgId.Equals(msgId) Then
                Return mailItem
            End If
        Next
        Return Nothing
    End Function

#Region "XML Services Events Handling"
    ''' <summary>
    ''' Any notification triggers a full resync, whatever it contains.
    ''' </summary>
    Private Sub OnMailNotif(ByVal EvtMailNotif As ValtaZa.MessagingService.MailNotifEvent) Handles m_Session.OnMailNotif
        UpdateMailBoxItemList()
    End Sub

    Private Sub OnReadStatusChangedHandler(ByRef sender As MailBoxItem, ByVal status As Boolean)
        RaiseEvent ReadStatusChanged(sender, status)
        MyGLog.Add(Assembly.ValtaZa, Severity.Trace, AocCommon.Category.Monitor, "MailBoxItem MsgId: " & sender.MsgId & " Read Status Updated")
    End Sub

    Private Sub OnMailBoxState(ByVal EvtMailBoxState As ValtaZa.MessagingService.MailBoxStateEvent) Handles m_Session.OnMailBoxState
        ' Converting one enum to another with CType keeps the underlying number, so the two enums
        ' must share their values.
        RaiseEvent MailBoxStateChanged(CType(EvtMailBoxState.mailboxState, MessagesManager.aocMessageItemState))
        MyGLog.Add(Assembly.ValtaZa, Severity.Trace, AocCommon.Category.Monitor, "Global State Change, Current State: " & EvtMailBoxState.mailboxState.ToString)
    End Sub

#End Region

#Region "XMLService Interface"
    ''' <summary>
    ''' Asks for messages starting at 0, at most 1000. Any failure, including an unset session, is
    ''' logged and Nothing is returned.
    ''' </summary>
    Private Function getMessages() As ValtaZa.MessagingService.IMMsgHeader()
        Dim msgHeaders() As ValtaZa.MessagingService.IMMsgHeader = Nothing

        Try
            msgHeaders = m_Session.getMessages(0, 1000)
        Catch ex As System.Exception
            MyGLog.Add(Assembly.ValtaZa, Severity.OSError, Category.AppError, "getMessages exception occur: " & ex.ToString)
        End Try
        Return msgHeaders
    End Function

    <System.Runtime.InteropServices.DispId(6)> _
    Public Function UpdateMailBoxItemList()

        Dim msgHeaders() As ValtaZa.MessagingService.IMMsgHeader
        msgHeaders = getMessages()
        Dim msgHeader As ValtaZa.MessagingService.IMMsgHeader = Nothing
        Dim mbItem As MailBoxItem = Nothing

        ' First pass: known ids get their header refreshed, which raises Modified, and new ids
        ' are added, which raises Added.
        If (msgHeaders IsNot Nothing) Then
            For Each msgHeader In msgHeaders
                mbItem = ItemFromMsgId(msgHeader.msgId)
                If Not mbItem Is Nothing Then
                    mbItem.MsgHeader = msgHeader
                    RaiseEvent Modified(mbItem)
                Else
                    Me.Add(msgHeader)
                End If
            Next

            Dim existingMessage As Boolean

            ' Second pass: drops items whose id is missing from the fetched list. For example,
            ' holding A, B and C with headers A, C and D, the first pass modifies A and C and adds
            ' D, and this pass removes B and raises Deleted for it.
            For Each mbItem In Me
                existingMessage = False
                For Each msgHeader In msgHeaders
                    If msgHeader.msgId = mbItem.MsgId Then
                        existingMessage = True
                        Exit For
                    End If
                Next
                If Not existingMessage Then
                    Remove(mbItem.MsgId)
                End If
            Next

        Else
            ' With no headers, every held item is removed and Deleted is raised for each.
            For Each mbItem In Me
                Remove(mbItem.MsgId)
            Next
        End If

        Return Nothing

    End Function

    '''<summary>This function deletes a message
    '''Part of the collection class, defined as dotnet class
    '''Note : This Method is not defined as a web method it does not appear on the wsdl definition</summary>
    ''' <param name="MsgId">Message identifier to be deleted</param>
    <System.Runtime.InteropServices.DispId(7)> _
    Public Function DeleteMessage(ByVal MsgId As String)
        ' One slot, holding the id. The local collection is not changed here.
        Dim MsgIdAsArray(0 To 0) As String

        Try
            If MsgId IsNot Nothing Then
                ' A Nothing id sends nothing; session errors are logged, not thrown.
                MsgIdAsArray(0) = String.Copy(MsgId)
                m_Session.deleteMessages(MsgIdAsArray)
            End If
        Catch ex As System.Exception
            MyGLog.Add(Assembly.ValtaZa, Severity.OSError, AocCommon.Category.AppError, "DeleteMessage exception occur: " & ex.ToString)
        End Try

        Return Nothing

    End Function

    '''<summary>This function deletes multiple messages
    '''Part of the collection class, defined as dotnet class
    '''Note : This Method is not defined as a web method it does not appear on the wsdl definition</summary>
    ''' <param name="MsgIdList">List of message identifiers to be deleted</param>
    <System.Runtime.InteropServices.DispId(8)> _
    Public Function DeleteMessages(ByVal MsgIdList() As String)

        Try
            If MsgIdList IsNot Nothing Then
                ' The caller's array is passed as given; a Nothing array is skipped.
                m_Session.deleteMessages(MsgIdList)
            End If
        Catch ex As System.Exception
            MyGLog.Add(Assembly.ValtaZa, Severity.OSError, AocCommon.Category.AppError, "DeleteMessages exception occur: " & ex.ToString)
        End Try

        Return Nothing

    End Function

    '''<summary>This function deletes all items 
    '''Part of the collection class, defined as dotnet class
    '''Note : This Method is not defined as a web method it does not appear on the wsdl definition</summary>
    <System.Runtime.InteropServices.DispId(10)> _
    Public Function DeleteAllMessages()

        Try
            ' Length is Count, filled from Count - 1 down to 0. For example, with 3 items,
            ' slots 2, 1 and 0 get ids in reverse enumeration order.
            Dim MsgIdList(0 To Count - 1) As String
            Dim Index As Integer = Count - 1
            Dim mbItem As MailBoxItem
            For Each mbItem In Me
                MsgIdList(Index) = String.Copy(mbItem.MsgId)
                Index -= 1
            Next
            ' With no items the array has length zero and deleteMessages is still called with it.
            ' Reading Count above may write trace lines.
            m_Session.deleteMessages(MsgIdList)
        Catch ex As System.Exception
            MyGLog.Add(Assembly.ValtaZa, Severity.OSError, AocCommon.Category.AppError, "DeleteAllMessages exception occur: " & ex.ToString)
        End Try

        Return Nothing

    End Function
#End Region

End Class

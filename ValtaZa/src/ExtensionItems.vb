'******************************************************************************
''' <summary>
''' COM clients bind to these GUIDs, so changing them breaks existing registrations.
''' </summary>
<ComClass(ExtensionItems.ClassId, ExtensionItems.InterfaceId, ExtensionItems.EventsId)> _
Public Class ExtensionItems
    Implements System.Collections.IEnumerable

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass takes these three strings as the GUIDs of the class, its default interface and its
    ''' events interface.
    ''' </summary>
    Friend Const ClassId As String = "914140A1-CC86-40a3-BC46-3040BD86AA94"
    Friend Const InterfaceId As String = "C0C6184F-8EC3-4ce2-BED3-D54A7A2DB881"
    Friend Const EventsId As String = "7AE3FD9E-A6A7-4cbe-A58C-AE3EA3572C96"
#End Region

    'collection items - stores all form instantiated ExtensionItem objects
    
    Private mCol As Collection

    'local variable(s) to hold property value(s)
    Private mvarAttachment As Attachment 'local copy
    Private mvarSessionEntryID As String    'local copy
    Private mvarPreferredEntryID As String  'local copy
    Private mvarAssociatedEntryID As String 'local copy


    ''' <summary>
    ''' Switch connection settings, read only by Add when it creates an item; changing them later
    ''' does not touch items already in the collection.
    ''' </summary>
    Private m_HostName As String
    Private m_Port As String
    Private m_PortType As Integer
    Private m_EvtPort As String
    Private m_EvtPortType As Integer
    ''' <summary>
    ''' Starts False; Add copies it into each new item, and the ExpectServiceStateNotification
    ''' setter also pushes it into existing ones.
    ''' </summary>
    Private m_bExpectServiceStateNotification As Boolean
    
    Public Sub New()
        MyBase.New()
        Initialize()
    End Sub

    Private Sub Initialize()
        ' Called only from the constructor; every other member relies on this keyed collection
        ' existing.
        mCol = New Collection
        m_bExpectServiceStateNotification = False
    End Sub

    Private Sub Terminate()
        ''empty
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator _
            Implements System.Collections.IEnumerable.GetEnumerator
        ' Hands out the underlying Collection's enumerator, so callers' For Each sees the items in
        ' the order Add inserted them.
        GetEnumerator = mCol.GetEnumerator
    End Function

    'simplified method 08/02/02
    Public Function Add(ByVal UserLogin As String, ByVal UserPassword As String, ByRef Ext_It As ExtensionItem, Optional ByVal SessionID As String = "") As Integer
        ' RetCode is set only by IPSetInit, so an existing login returns 0; success is signalled
        ' by Ext_It being non-Nothing, not by this value.
        Dim RetCode As Integer = 0
        Ext_It = Nothing

        Try
            Dim fAlreadyAdded As Boolean
            fAlreadyAdded = False

            'check already added UserLogins, regardless of case as the collection keys are
            For Each Ext_It In mCol
                ' A match only refreshes the password and, when one is given, the session ID, then
                ' returns that same item without a new IPSetInit or login.
                If StrComp(Ext_It.UserLogin, UserLogin, CompareMethod.Text) = 0 Then
                    fAlreadyAdded = True
                    Ext_It.UserPassword = UserPassword
                    If SessionID <> "" Then
                        Ext_It.session.SessionID = SessionID
                    End If
                    Exit For
                End If
            Next

            If Not fAlreadyAdded Then
                Dim oAttchmnt As Attachment

                Ext_It = New ExtensionItem
                'create Attachment object for the class
                'it will always be the same for every created Ext_It
                'but must be done on every creation

                oAttchmnt = Ext_It.Attachments.Add("")
                oAttchmnt.Parent = Me

                'set properites from Add parameters
                Ext_It.LineName = UserLogin
                Ext_It.Address = "" 'test account does not have any numbers assigned to it

                'fill additional properites
                'not necessarily but can be done
                Ext_It.SwitchInfo = Hostname 'switch Hostname
                Ext_It.SwitchPort = Port
                Ext_It.SwitchPortType = PortType
                Ext_It.SwitchEvtPort = EvtPort
                Ext_It.SwitchEvtPortType = EvtPortType

                Ext_It.UserLogin = UserLogin
                Ext_It.UserPassword = UserPassword
                Ext_It.session.SessionID = SessionID
                Ext_It.ExpectServiceStateNotification = m_bExpectServiceStateNotification

                ' IPSetInit reports success through its return value and puts its status in
                ' RetCode; on failure the item is dropped before any login and never enters the
                ' collection.
                If Not Ext_It.IPAPI.IPSetInit(RetCode) Then
					MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, _
					   "ExtensionItems.Add: IPSetInit returned error - " & RetCode.ToString)
					Ext_It = Nothing
                    Exit Try
                Else
					MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocInfo, AocCommon.Category.ExceptionDump, _
					"ExtensionItems.Add: IPSetInit returned OK - " & RetCode.ToString)
                End If

                ' Only a successful login adds the item, keyed by the login text as passed; a
                ' failed login terminates the item and hands back Nothing, with RetCode still
                ' holding the IPSetInit status.
                If Ext_It.session.Login() Then
                    mCol.Add(Ext_It, UserLogin)
                    ' EntryID is the 1-based position just taken, e.g. the third item added gets
                    ' "3"; later removals do not renumber the items already present.
                    Ext_It.EntryID = mCol.Count.ToString

                Else
                    Ext_It.Terminate()
                    Ext_It = Nothing
                End If
            End If
        Catch ex As Exception
			' Any exception, including one from Login or Collection.Add, leaves Ext_It as Nothing
			' while RetCode keeps whatever IPSetInit set.
			MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, "Add exception occur: " & ex.ToString)
            Ext_It = Nothing
        End Try

        Return RetCode
    End Function

    Public ReadOnly Property Count() As Integer
        Get
            ' When an attachment's session owns a different ExtensionItems, the count comes from
            ' that session's collection instead of mCol; in every other case it is the local item
            ' count.
            If Not Attachment Is Nothing Then
                If Not (Attachment.Session Is Nothing) Then
                    If Attachment.Session.ExtensionItems IsNot Me Then
                        Count = Attachment.Session.ExtensionItems.Count
                    Else
                        Count = mCol.Count
                    End If
                Else
                    Count = mCol.Count
                End If
            Else
                Count = mCol.Count
            End If
        End Get
    End Property

    Public Sub RemoveAll()
        Dim Ext As ExtensionItem

        ' Each pass removes position 1, the current front of the collection, and terminates the
        ' item the loop is visiting.
        For Each Ext In mCol
            mCol.Remove(1)
            Ext.Terminate()
            Ext = Nothing
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As ExtensionItem
        Get
            ' vntIndexKey may be a 1-based Integer position or a login String key, as
            ' Collection.Item accepts either; an unknown key or out-of-range index is logged and
            ' yields Nothing instead of throwing.
            Item = Nothing
            Try
                Item = mCol.Item(vntIndexKey)
            Catch ex As ArgumentException
			MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, "ExtensionItems Item exception occur: " & ex.ToString)
            Catch ex As IndexOutOfRangeException
			MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, "ExtensionItems Item exception occur: " & ex.ToString)
            Catch ex As Exception
			MyGLog.Add(AocCommon.Assembly.ValtaZa, AocCommon.Severity.aocErr, AocCommon.Category.AuditTrailErr, "ExtensionItems Item exception occur: " & ex.ToString)
            End Try
        End Get
    End Property

    Public Property Attachment() As Attachment
        Get
            Attachment = mvarAttachment
        End Get

        Set(ByVal Value As Attachment)
            mvarAttachment = Value
        End Set

    End Property

    Public Property SessionEntryID() As String
        Get
            SessionEntryID = mvarSessionEntryID
        End Get

        Set(ByVal Value As String)
            mvarSessionEntryID = Value
        End Set

    End Property

    Public Property PreferredEntryID() As String
        Get
            PreferredEntryID = mvarPreferredEntryID
        End Get

        Set(ByVal Value As String)
            ' Val turns the text into a 1-based index, so "2" means the second item; an index
            ' outside the collection is ignored.
            If Val(Value) >= 1 And Val(Value) <= mCol.Count Then
                mvarPreferredEntryID = Value
            End If
        End Set

    End Property

    Public Property AssociatedEntryID() As String
        Get
            AssociatedEntryID = mvarAssociatedEntryID
        End Get

        Set(ByVal Value As String)
            ' Here the text is used as a collection key, not as an index; an unknown key is
            ' ignored.
            If mCol.Contains(Value) Then
                mvarAssociatedEntryID = Value
            End If
        End Set

    End Property

    Private Function GetItemFromAddress(ByRef ExtAddress As String) As ExtensionItem
        Dim Ext As ExtensionItem

        ' Searches the session's collection reached through Attachment, not mCol, and returns the
        ' first item whose Address equals the text exactly, or Nothing. Attachment and its Session
        ' must both be set, since neither is checked here.
        For Each Ext In Attachment.Session.ExtensionItems
            If Ext.Address = ExtAddress Then
                GetItemFromAddress = Ext
                Exit Function
            End If
        Next

        GetItemFromAddress = Nothing
    End Function

    Public Property Hostname() As String
        Get
            Return m_HostName
        End Get
        Set(ByVal Value As String)
            m_HostName = Value
        End Set
    End Property

    Public Property Port() As String
        Get
            Return m_Port
        End Get
        Set(ByVal Value As String)
            m_Port = Value
        End Set
    End Property
    Public Sub Remove(ByVal UserLogin As String)
        Dim Ext As ExtensionItem

        For Each Ext In mCol
            ' This match is case-sensitive, unlike the lookup in Add, so a login that differs only
            ' in case is not removed; the removed item is not terminated, unlike in RemoveAll.
            If Ext.UserLogin = UserLogin Then
                mCol.Remove(UserLogin)
                Ext = Nothing
                Exit Sub
            End If
        Next
    End Sub

    Public Sub Remove(ByRef ext_it As ValtaZa.ExtensionItem)
        'only if the Ext_It is set with allright values
        If Not ext_it Is Nothing Then
            ' Removes by the item's own login key and clears the caller's reference through ByRef;
            ' a Nothing argument does nothing, and an item whose key is not in the collection
            ' makes Collection.Remove throw.
            mCol.Remove(ext_it.UserLogin)
            ext_it = Nothing
        End If
    End Sub

    Public Property PortType() As Integer
        Get
            Return m_PortType
        End Get
        Set(ByVal Value As Integer)
            m_PortType = Value
        End Set
    End Property

    Public Property EvtPort() As String
        Get
            Return m_EvtPort
        End Get
        Set(ByVal Value As String)
            m_EvtPort = Value
        End Set
    End Property

    Public Property EvtPortType() As Integer
        Get
            Return m_EvtPortType
        End Get
        Set(ByVal Value As Integer)
            m_EvtPortType = Value
        End Set
    End Property

    ''' <summary>
    ''' Hidden from COM clients, so only .NET callers can change this flag.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property ExpectServiceStateNotification() As Boolean
        Get
            Return Me.m_bExpectServiceStateNotification
        End Get
        Set(ByVal Value As Boolean)
            Me.m_bExpectServiceStateNotification = Value
            Dim ext As ExtensionItem
            ' Existing items get the new value too, so items added before and after the change
            ' agree.
            For Each ext In Me.mCol
                ext.ExpectServiceStateNotification = Value
            Next
        End Set
    End Property

    Private Enum aocExtensionsProperties
        PropPreferredLine = 0
    End Enum

End Class
'******************************************************************************

' Keeps the calls of one extension in a keyed VB Collection and exposes them to COM clients, with
' an event as each call is added and events as the count, capabilities or current call change. New
' calls come from Add, which takes a given key or the lowest free key from "0" to "9", gives the
' item the session of the parent ExtensionItem, and raises NewCallItem. MakeCall, Transfer and
' Conference look up items by key and pass work to CallItem, while Unpark and Pickup pass it to
' the ExtensionItem that is the Attachment parent. Attachment.Parent must therefore be an
' ExtensionItem before any of these are used.
Imports AocCommon

''' <summary>
''' The three constants below are the COM class, interface and events GUIDs; the class's COM
''' identity rests on them, so they must stay unchanged.
''' </summary>
<Microsoft.VisualBasic.ComClass(CallItems.ClassId, CallItems.InterfaceId, CallItems.EventsId)> Public Class CallItems
    Implements IEnumerable

#Region " COM GUIDs "
    Friend Const ClassId As String = "D9F4660E-8760-4f0c-8C45-18312227F647"
    Friend Const InterfaceId As String = "9F761C4C-30DB-4ab5-951E-13FF194DCE06"
    Friend Const EventsId As String = "99378421-CF49-4cce-9511-77631801F6C8"
#End Region

    'local variable(s) to hold property value(s)
    Private mCol As Collection 'local copy
    ''' <summary>
    ''' Last count reported through PropertyChange; the Count getter compares it with the live count
    ''' to decide whether to raise the event.
    ''' </summary>
    Private mvarCount As Integer

    ''' <summary>
    ''' Created on first read of Attachment; Unpark and Pickup read this field directly, so it must
    ''' already have been set or read before they are called.
    ''' </summary>
    Private mvarAttachment As Attachment
    ''' <summary>
    ''' Bit mask of aocCallsCapabilities flags; MakeCall tests the MultiCallMakeCall bit here before
    ''' dialing.
    ''' </summary>
    Private mvarCapabilities As Integer
    ' one of the aocCallsCapabilities enumerators
    Private mvarCurrentCallEntryID As String
    ''' <summary>
    ''' Only Add copies this value into items, so it must be set before calls are added to reach
    ''' them.
    ''' </summary>
    Private mvarExtensionEntryID As String 'Extension Entry ID for Current CallItems collection
    Private mvarLastOnholdCallEntryID As String ' LastOnholdCallEntryID , converted from locked variable  in original clsPresentationExtension.cls
    ' string=> LastOnholdCallEntryID

#Region " Event Statements "
    ''' <summary>
    ''' Raised by Add with the new item's key, after the item is in the collection.
    ''' </summary>
    Event NewCallItem(ByRef vntKeyIndex As Object)
    ''' <summary>
    ''' Raised only when a value really changes, with the property that changed and its new value.
    ''' </summary>
    Event PropertyChange(ByRef _Property As aocCallsProperties, ByRef value As Object)
#End Region

#Region " Option Item declaration "
    ''' <summary>
    ''' MakeCall treats an address with this case-sensitive prefix as digits to send on the current
    ''' call, not as a number to dial.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> Public Const DtmfPrefix As String = "DTMF"
#End Region

#Region " Enums "
    ''' <summary>
    ''' Flag values that combine bitwise; together they sum to 0x1886.
    ''' </summary>
    Public Enum aocCallsCapabilities
        MultiCallMakeCall = &H2
        MultiCallPickup = &H4
        MultiCallUnpark = &H80
        MultiCallTransfer = &H800
        MultiCallConference = &H1000
    End Enum
    Public Enum aocCallsProperties
        PropCount
        PropCurrentCallEntryID
        PropCallsCapabilities
    End Enum
#End Region

#Region " CallItems Collection Collection management "
    Private Sub Initialize()   'Implicit
        'create the collection when class is created
        mCol = New Collection
    End Sub

    Public Sub New()
        'sub New() must exist when Initialize() exists
        MyBase.New()
        Initialize()
    End Sub

    Private Sub Terminate()
        'destroy collection when class is terminated
        mCol = Nothing
    End Sub
#End Region

#Region " CallItems Enumerator "
    ''' <summary>
    ''' Yields the stored CallItem objects in the order they were added.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisibleAttribute(False)> Public Function _
        GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
        'this property allows you to enumerate
        'this collection with the For..Each syntax
        GetEnumerator = mCol.GetEnumerator
    End Function
#End Region

#Region " CallItems Collection Item read "
    '=====================================================================
    '= objects may also be stored in a collection
    '= to make objects references easier, each object
    '= can be referenced by a key.

    '= this call returns one object, based on its key
    '= the object must have been added to the collection
    '= with the key value being passed (use a variant)

    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As CallItem
        Get
            'used when retrieving an object by key
            ':[in]vntIndexKey = the key of the desired object
            'this sub can be called directly from your code, or
            'used as a reference to an object from a collection
            'ie, Set itemX = something.Item("key")
            Item = Nothing

            ' Spaces are stripped from string keys, so lookup only finds keys that were stored
            ' with no spaces; non-string keys pass through unchanged.
            If vntIndexKey.GetType Is GetType(String) Then
                vntIndexKey = DirectCast(vntIndexKey, String).Replace(" ", "")
            End If
            Try
                ' A String key is matched by name; a numeric key is taken by the Collection as a
                ' 1-based position.
                Item = DirectCast(mCol.Item(vntIndexKey), CallItem)
            Catch eArg As ArgumentException
                ' A missing key is an expected case: it is logged at Info level and the property
                ' returns Nothing, never throwing.
                Item = Nothing
                MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItems.Item with reference: " + vntIndexKey + " doesn't exist.")
            Catch e As Exception
                MyGLog.Add(Assembly.Dial, Severity.ProgrammingError, Category.Function_I_Doubted, "CallItems.Item " + e.ToString)
            End Try
        End Get
    End Property
#End Region

#Region " CallItems Collection Count handling and Add New Item "
    '=====================================================================

    '= this call returns the count of
    '= the number of items in the collection
    '= it has no parameters
    ReadOnly Property Count() As Integer
        Get
            Dim lCount As Integer = mCol.Count
            ' Reading Count is what raises PropertyChange(PropCount); Add and Remove rely on this
            ' by reading Count after changing the collection.
            If lCount <> mvarCount Then
                mvarCount = lCount
                MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "callitems.Count Raise Event PropertyChange CallItems.Count = " & lCount)
                RaiseEvent PropertyChange(aocCallsProperties.PropCount, mvarCount)
            End If
            Return mCol.Count
        End Get
    End Property

    Public Function Add(Optional ByRef sKey As String = "") As CallItem
        ' entry = new call unique key - free key
        Dim itm As New CallItem

        ' DirectCast fails unless Attachment.Parent is an ExtensionItem, so the parent must be set
        ' before any call is added.
        itm.Session = DirectCast(Me.Attachment.Parent, ExtensionItem).session

        ' An empty key asks for a generated key; any other key is used as given.
        If Len(sKey) = 0 Then
            Dim szNewKey As String
            ' add callitems.item(i)
            szNewKey = GetNewKey()
            ' An empty key means all ten slots from "0" to "9" are taken; Add then returns Nothing
            ' and no event is raised.
            If Not String.IsNullOrEmpty(szNewKey) Then
                mCol.Add(itm, szNewKey)
                itm.EntryID = szNewKey
                itm.ExtensionEntryID = mvarExtensionEntryID
                itm.Attachment.Parent = Me
                MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItems.Add Raise Event NewCallItem szNewKey: " & szNewKey)
                RaiseEvent NewCallItem(szNewKey)
                ' NewCallItem is raised before this Count read, so listeners see the new item
                ' first and the PropertyChange for the count after it.
                mvarCount = Me.Count
            Else
                MyGLog.Add(Assembly.Dial, Severity.ProgrammingError, Category.Function_I_Doubted, "CallItems.Add No new key available, add canceled " & szNewKey)
                '= mvarCount not incremented!
                itm = Nothing
            End If
        Else
            ' The Collection throws ArgumentException for a key already in use, and that exception
            ' leaves Add without the item being stored.
            mCol.Add(itm, sKey)
            itm.EntryID = sKey
            itm.ExtensionEntryID = mvarExtensionEntryID
            itm.Attachment.Parent = Me
            MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItems.Add Raise Event NewCallItem sKey: " & sKey)
            RaiseEvent NewCallItem(sKey)
            mvarCount = Me.Count
        End If
        'set the properties passed into the method
        'Return the object created
        Add = itm
    End Function

#End Region

    ''' <summary>
    ''' Tries the keys "0" to "9" in turn and returns the first one not in the collection; with "0",
    ''' "1" and "3" taken it returns "2", and with all ten taken it returns String.Empty.
    ''' </summary>
    Private Function GetNewKey() As String
        Dim i As Short
        Dim theKey As String = String.Empty
        Dim theCallItem As CallItem = Nothing
        Try
            For i = 0 To 9
                Try
                    ' The reset is needed because a failed lookup leaves the variable as it was;
                    ' without it a free key after a taken one would look taken.
                    theCallItem = Nothing
                    theCallItem = DirectCast(mCol.Item(i.ToString), CallItem)
                Catch eArg As ArgumentException
                Catch eIE As IndexOutOfRangeException
                End Try
                If theCallItem Is Nothing Then
                    GetNewKey = i.ToString

                    Exit Function
                Else
                    ' A cleared call is only logged here; it keeps its key, so it still blocks
                    ' that slot until Remove is called for it.
                    If theCallItem.State = CallItem.aocCallStates.callstateCleared Then
                        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItems.GetNewKey() => CallItems.remove() Indexkey: " & theCallItem.EntryID)
                    End If
                End If
            Next
        Catch e As Exception
            MyGLog.Add(Assembly.Dial, Severity.ProgrammingError, Category.Function_I_Doubted, "CallItems.GetNewKey() " & e.ToString)
        End Try
        Return theKey
    End Function
#Region " CallItems Collection Item remove "

    '= this call allows you to delete an object from the
    '= collection, based on its key, and not on its index

    Public Sub Remove(ByRef vntIndexKey As Object)
        Dim theCallItem As CallItem
        Dim cntIndex As Short
        ' Item is used as an existence check so a missing key returns quietly, never throwing from
        ' the Collection.
        theCallItem = Item(vntIndexKey)
        If theCallItem Is Nothing Then Exit Sub
        mCol.Remove(vntIndexKey)
        ' The Count read raises PropertyChange(PropCount) for the removal; the stored value itself
        ' is not used.
        cntIndex = Me.Count
    End Sub

#End Region

#Region " CallItems Collection attachment "
    ' 2- VB6 Version compliant Collection management
    Public Property Attachment() As Attachment
        Get
            ' Lazy creation means reading Attachment never returns Nothing.
            If mvarAttachment Is Nothing Then
                mvarAttachment = New Attachment()
            End If
            Attachment = mvarAttachment
        End Get
        Set(ByVal Value As Attachment)
            mvarAttachment = Value
        End Set
    End Property
#End Region

#Region " CallItems Collection mgt capabilities "
    Public Property Capabilities() As aocCallsCapabilities
        Get
            MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItems.Capabilities = " & mvarCapabilities)
            ' Every read is logged, including the reads made by callers polling the value.
            Return mvarCapabilities
        End Get
        Set(ByVal Value As aocCallsCapabilities)
            ' The event fires only on a real change; UpdateCallsCapabilities relies on this when
            ' it writes the same mask again.
            If Value <> mvarCapabilities Then
                mvarCapabilities = Value
                MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItems.Set_Capabilities Raise Event PropertyChange aocCallsProperties.PropCallsCapabilities: " & Value)
                RaiseEvent PropertyChange(aocCallsProperties.PropCallsCapabilities, Value)
            End If
        End Set
    End Property

    Friend Sub UpdateCallsCapabilities()
        ' Purpose : Update CallItems Capabilities Extension Item collection based on each CallItem.StateCapabilities 
        ' Input : 
        ' Output : CallItems Extensions property
        Dim ecapabilities As Integer = &H1886
        Dim Iscalls As Boolean = False
        Dim iCall As CallItem
        For Each iCall In Me.mCol 'Each Call
            ' One conferenced call is enough to decide, so the loop stops at the first one.
            If iCall.State = CallItem.aocCallStates.CallStateConferenced Then
                Iscalls = True
                Exit For
            End If
        Next iCall
        If Iscalls = True Then
            ' Clearing MakeCall and Pickup leaves 0x1880, so MakeCall refuses to dial while a
            ' conference exists.
            ecapabilities = ecapabilities And Not (aocCallsCapabilities.MultiCallMakeCall Or aocCallsCapabilities.MultiCallPickup)
        Else
            For Each iCall In Me.mCol '(conference has been removed)
                ' With no conferenced call, each call restores its own capabilities and the full
                ' 0x1886 mask is kept.
                iCall.RestoreCallCapabilities()
            Next
        End If
        ' Writing through the property, not the field, is what raises PropertyChange when the mask
        ' differs.
        Capabilities = ecapabilities ' new for COM       
    End Sub
#End Region

#Region " CallItems Collection mgt current call entry ID, ExtensionEntryID  and LastOnholdCallEntryID "
    ' 2- VB6 to ActiveX Collection management
    Public Property CurrentCallEntryID() As String
        Get
            Return mvarCurrentCallEntryID
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing as equal to "", so setting "" on an unset ID
            ' raises no event.
            If Value <> mvarCurrentCallEntryID Then
                mvarCurrentCallEntryID = Value
                MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "CallItems.Set_CurrentCallEntryID Raise Event PropertyChange aocCallsProperties.PropCurrentCallEntryID: " & Value)
                RaiseEvent PropertyChange(aocCallsProperties.PropCurrentCallEntryID, Value)
            End If
        End Set
    End Property

    Public Property ExtensionEntryID() As String
        Get
            Return mvarExtensionEntryID
        End Get
        Set(ByVal Value As String)
            mvarExtensionEntryID = Value
        End Set
    End Property

    Public Property LastOnholdCallEntryID() As String
        Get
            Return mvarLastOnholdCallEntryID
        End Get
        Set(ByVal Value As String)
            ' No event is raised for this property; it is just stored for callers to read.
            If Value <> mvarLastOnholdCallEntryID Then
                mvarLastOnholdCallEntryID = Value
            End If
        End Set
    End Property
#End Region

#Region " CallItems Simple consultation Transfer (validate) - Conference "
    Public Function Transfer(ByRef CallEntryID As String, ByRef ConsultCallEntryID As String, Optional ByRef ToVM As Boolean = False) As Boolean
        ' purpose: Simple consultation Transfer
        ' remark: The call invoking Transfer() must be the only active call on the extension
        '   otherwise Transfer() does not know which SimplifiedCall or VMTransfer to perform
        ' Extension delegation can be inserted here
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "Begin Function CallItems.Transfer -  CallEntryID: " & CallEntryID & " ConsultCallEntryID: " & ConsultCallEntryID & "ToVM: " & ToVM.ToString)
        Dim theCall As CallItem = Item(CallEntryID)
        Dim theConsultCall As CallItem = Item(ConsultCallEntryID)
        ' Both keys must resolve; a missing one is logged by Item and the method returns False
        ' without calling Transfer.
        If theCall IsNot Nothing And theConsultCall IsNot Nothing Then
            ' True only means both items were found and Transfer was called on the first with the
            ' consult call's CallID.
            theCall.Transfer(ToVM, theConsultCall.CallID)
            Return True
        End If
        Return False
    End Function

    Public Function Conference(ByRef CallEntryID As String, ByRef ConsultCallEntryID As String) As Boolean
        ' purpose: Simple consultation call Conference
        ' Extension Delegation can be inserted here
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "Begin Function CallItems.Conference - CallEntryID: " & CallEntryID & " ConsultCallEntryID: " & ConsultCallEntryID)
        Dim theCall As CallItem = Item(CallEntryID)
        Dim theConsultCall As CallItem = Item(ConsultCallEntryID)
        If theCall IsNot Nothing And theConsultCall IsNot Nothing Then
            ' Val turns CallID into a number from its leading numeric characters; for example "12"
            ' gives 12.
            theCall.Conference(Val(theConsultCall.CallID))
            Return True
        End If
        Return False
    End Function
#End Region
#Region " CallItems  MakeCall - Unpark "
    Public Function MakeCall(ByRef DialableAddress As String) As CallItem
        Dim retCode As Integer
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "Begin Function CallItems.MakeCall - DialableAddress: " & DialableAddress)
        Dim eNewCall As CallItem = Nothing

        ' The Boolean test becomes -1 or 0 and is ANDed with the mask; with 0x1886, -1 And (0x1886
        ' And 2) gives 2, which is non-zero, so dialing goes ahead. A Nothing address throws at
        ' Length.
        If Not DialableAddress.Length = 0 And (mvarCapabilities And CallItems.aocCallsCapabilities.MultiCallMakeCall) Then
            Dim theNewCallEntryID As String
            Dim theNewCall As CallItem
            ' A DTMF request never creates a call; it returns the existing current call or
            ' Nothing.
            If DialableAddress.StartsWith(DtmfPrefix) Then
                MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, " **** DTMF Call begin")
                ' Reading Count here may itself raise PropertyChange(PropCount).
                If Count = 0 Then
                    MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, " **** Sorry DTMF Calls only available on existing calls")
                    eNewCall = Nothing
                Else ' callitems.count > 0
                    'generate dtmf digit on the current call
                    eNewCall = Item(CurrentCallEntryID)
                    ' The digits sent are the address without the prefix, so "DTMF123#" sends
                    ' "123#"; CurrentCallEntryID must name a stored call for anything to be sent.
                    If eNewCall IsNot Nothing Then
                        eNewCall.GenerateDTMFDigits(DialableAddress.Remove(0, DtmfPrefix.Length))
                    End If
                End If

                MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, " **** DTMF Call end")
            Else
                Dim bquit As Boolean = True
                Dim Hostcall As CallItem
                ' Calls are checked in the order they were added and the first one that matches a
                ' case decides; calls in other states are skipped.
                For Each Hostcall In mCol
                    ' A call with no state yet blocks the new call.
                    If Hostcall.State = CallItem.aocCallStates.CallStateNone Then
                        bquit = False
                        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, " CallItem.State = CallStateNone, call canceled")
                        Exit For
                    ElseIf Hostcall.State = CallItem.aocCallStates.CallStateInit And _
                        Not DialableAddress = Hostcall.OriginalCalledAddress.Number And _
                        Not DialableAddress = Hostcall.OriginalCalledAddress.DialableNumber And _
                        Not DialableAddress = Hostcall.OriginalCalledAddress.CanonicalNumber Then
                        ' A call still in Init or Alerting for a different address is cleared to
                        ' make room, and the new call then goes ahead.
                        Hostcall.Clear()
                        Exit For
                    ElseIf Hostcall.State = CallItem.aocCallStates.CallStateAlerting And _
                        Not DialableAddress = Hostcall.OriginalCalledAddress.Number And _
                        Not DialableAddress = Hostcall.OriginalCalledAddress.DialableNumber And _
                        Not DialableAddress = Hostcall.OriginalCalledAddress.CanonicalNumber Then
                        Hostcall.Clear()
                        Exit For
                    ElseIf Hostcall.State = CallItem.aocCallStates.CallStateInit And _
                    Not DialableAddress = Hostcall.OriginalCalledAddress.Number And _
                    Not DialableAddress = Hostcall.OriginalCalledAddress.DialableNumber And _
                    Not DialableAddress = Hostcall.OriginalCalledAddress.CanonicalNumber Then
                        Hostcall.Clear()
                        Exit For
                    ElseIf Hostcall.State = CallItem.aocCallStates.CallStateAlerting And _
                    (DialableAddress = Hostcall.OriginalCalledAddress.Number Or _
                        DialableAddress = Hostcall.OriginalCalledAddress.CanonicalNumber Or _
                        DialableAddress = Hostcall.OriginalCalledAddress.DialableNumber) Then
                        ' Alerting for the same address (as Number, CanonicalNumber or
                        ' DialableNumber) blocks a second call to it.
                        bquit = False
                        Exit For
                    ElseIf Hostcall.State = CallItem.aocCallStates.CallStateReOffering Then
                        ' A reoffered call also blocks the new call.
                        bquit = False
                        Exit For
                    End If
                Next
                If bquit Then
                    MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, " **** MakeCall begin")
                    ' Add raises NewCallItem before dialing, so listeners may see an item that is
                    ' removed at once if Dial fails.
                    theNewCall = Add()
                    If theNewCall IsNot Nothing Then
                        theNewCallEntryID = theNewCall.EntryID
                        retCode = theNewCall.Dial(DialableAddress)
                        ' A non-zero Dial result means failure: the item is removed, which frees
                        ' its key for the next call, and Nothing is returned.
                        If retCode <> 0 Then
                            MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "  CalItems.MakeCall(): Dial NOK => CallItems.Remove Indexkey: " & theNewCallEntryID)
                            Remove(theNewCallEntryID)
                            eNewCall = Nothing
                        Else
                            eNewCall = theNewCall
                        End If
                        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, " **** MakeCall end")
                    Else
                        ' Add returns Nothing when all ten keys are in use, so no call is dialed.
                        MyGLog.Add(Assembly.Dial, Severity.ProgrammingError, Category.Function_I_Doubted, "No available call item to perform CalItems.MakeCall(): Dial NOK => CallItems is Nothing")
                    End If
                End If
            End If ' dtmf or not
        Else
            eNewCall = Nothing
        End If
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "End Function CallItems.MakeCall")
        Return eNewCall
    End Function

    Public Function Unpark(ByRef ParkerAddress As String) As Integer
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "Begin Function CallItems.Unpark - ParkerAddress: " & ParkerAddress)
        ' A Nothing address throws ArgumentNullException; an empty string is passed on unchanged.
        If ParkerAddress Is Nothing Then
            Throw New System.ArgumentNullException
        Else
            ' Uses the field, not the property, so it needs the Attachment already set with an
            ' ExtensionItem parent.
            Dim myExtensionItem As ExtensionItem = DirectCast(mvarAttachment.Parent, ExtensionItem)
            myExtensionItem.UnPark(ParkerAddress)
        End If
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "End Function CallItems.Unpark")
    End Function

    Public Function Pickup(ByRef AlertingAddress As String) As Integer
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "Begin Function CallItems.Pickup - AlertingAddress: " & AlertingAddress)
        ' Like Unpark, this throws only for Nothing and passes the address on to the parent
        ' ExtensionItem.
        If AlertingAddress Is Nothing Then
            Throw New System.ArgumentNullException
        Else
            Dim myExtensionItem As ExtensionItem = DirectCast(mvarAttachment.Parent, ExtensionItem)
            myExtensionItem.Pickup(AlertingAddress)
        End If
        MyGLog.Add(Assembly.Dial, Severity.Info, Category.Function_i_do, "End Function CallItems.Pickup")
    End Function

#End Region

#Region " CallItems  CallItemExtendedFeatures "
    Public Property CallItemExtendedFeatures() As Boolean
        ' Purpose: Allows access to CallItem.ExtendedFeature property, 
        ' Purpose: to force RDS restriction (in order to perform basic datalink dtmf not implemented in AOC3 Nuance DID VM)
        Get
            ' CallItem.ExtendedFeatures is read through the type name, so it is shared: setting it
            ' here affects every CallItem, not just those in this collection.
            CallItemExtendedFeatures = CallItem.ExtendedFeatures
        End Get
        Set(ByVal Value As Boolean)
            CallItem.ExtendedFeatures = Value
        End Set
    End Property
#End Region

End Class

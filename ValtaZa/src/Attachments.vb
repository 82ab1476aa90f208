Option Strict Off
Option Explicit On

''' <summary>
''' These three GUIDs identify the class to COM clients. Changing them breaks every client built
''' against the registered ones.
''' </summary>
<ComClass(Attachments.ClassId, Attachments.InterfaceId, Attachments.EventsId)> Public Class Attachments
	
    Implements System.Collections.IEnumerable

    Friend Const ClassId As String = "8DFEE24C-3BD2-4e86-A5C2-BED583A3BF6F"
    Friend Const InterfaceId As String = "EA46CB86-A645-4e73-A81D-C855804E2C76"
    Friend Const EventsId As String = "DC88832E-851E-4e1c-B6C3-72146D5EDC32"
    
	'local variable to hold collection
    Private mCol As Collection
	
	Private Sub Initialize()
		'creates the collection when this class is created
		mCol = New Collection
	End Sub
	Public Sub New()
		MyBase.New()
		Call Initialize()
	End Sub
	Private Sub Terminate()
		
		'destroys collection when this class is terminated
		mCol = Nothing
		
	End Sub
	
	''' <summary>
	''' Hidden from COM; .NET callers use it for For Each.
	''' </summary>
	<System.Runtime.InteropServices.ComVisible(False)> Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator()
	End Function
	
	''' <summary>
	''' An empty key adds the item without a key. A key that is already present makes Collection.Add
	''' throw, and the new Attachment is discarded.
	''' </summary>
	Public Function Add(Optional ByRef sKey As String = "") As Attachment
		'create a new object
        Dim objNewMember As Attachment
        objNewMember = New Attachment
		If sKey.Length = 0 Then
            mCol.Add(objNewMember)
		Else
            mCol.Add(objNewMember, sKey)
		End If
		
        Add = objNewMember
		
	End Function
	
	Public ReadOnly Property Count() As Integer
		Get
			'used when retrieving the number of elements in the
			'collection. Syntax: Debug.Print x.Count
            Count = mCol.Count()
		End Get
	End Property
	
	Public Sub Remove(ByRef vntIndexKey As Object)
		mCol.Remove(vntIndexKey)
	End Sub
	
	''' <summary>
	''' Accepts a 1-based index or a string key. An index out of range or an unknown key throws.
	''' </summary>
	Public ReadOnly Property Item(ByVal vntIndexKey As Object) As Attachment
		Get
			'used when referencing an element in the collection
			'vntIndexKey contains either the Index or Key to the collection,
			'this is why it is declared as a Variant
			'Syntax: Set foo = x.Item(xyz) or Set foo = x.Item(5)
			Item = mCol.Item(vntIndexKey)
		End Get
	End Property
End Class

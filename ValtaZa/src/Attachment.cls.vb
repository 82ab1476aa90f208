''' <summary>
''' The three GUIDs below set the COM class, interface and event identities that clients are bound
''' to.
''' </summary>
<ComClass(Attachment.ClassId, Attachment.InterfaceId, Attachment.EventsId)> _
Public Class Attachment

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Friend Const ClassId As String = "E187F78B-70CB-4cea-A88C-A65BCF85680A"
    Friend Const InterfaceId As String = "3FEB9F97-52E8-4e0b-9DBF-33F8A0CB3444"
    Friend Const EventsId As String = "E82B7A14-2A9B-40d0-866F-4937E5D5EB8D"
#End Region

    ' local variable(s) to hold property value(s)
    Private mvarSession As Session 'local copy
    ''' <summary>
    ''' Holds the Session reference that COM clients set and read back.
    ''' </summary>
    Public Property Session() As Session
        Get
            Session = mvarSession
        End Get
        Set(ByVal Value As Session)
            'used when assigning an Object to the property, on the left side of a Set statement.
            'Syntax: Set x.Session = Form1
            mvarSession = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept out of COM exposure by the attribute below, so only .NET callers can set or read the
    ''' parent.
    ''' </summary>
    Private mvarParent As Object
    '-----------------------------------------------
    '  Use "Connection" form to simulate a parent object. This was necessary
    'because The WebService client proxy configuration within the VB or
    'VBA Application with be synchronous or Asynchronous depending if the proxy is
    'referenced by a WithEvents variable. This WithEvents instruction is not possible
    'if the module is not a VB Form.
    'As a temporary solution a VB Form is used to store and reference the proxy object.
    '-----------------------------------------------
    <System.Runtime.InteropServices.ComVisible(False)> _
    Public Property Parent() As Object
        Get
            Parent = mvarParent
        End Get
        Set(ByVal Value As Object)
            'used when assigning an Object to the property, on the left side of a Set statement.
            'Syntax: Set x.Parent = Form1
            mvarParent = Value
        End Set
    End Property



End Class

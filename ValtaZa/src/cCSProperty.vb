''' <summary>
''' Holds one value from the current user's registry, named by a subkey path and a value name, and
''' reads or writes it through Microsoft.Win32.Registry.CurrentUser. ReadReg loads the value into
''' RegValueData, and SaveReg writes it back. The protected SaveReg overload lets a subclass store
''' an object of another type instead. Every registry failure is caught and dropped, so callers see
''' no error and the cached data stays as it was.
''' </summary>
Public Class cCSProperty

    Protected mvarRegKey As String
    Protected mvarRegValue As String
    Protected mvarRegValueData As String
    Protected mvarAvailability As Integer
    Protected mvarbIsWrite As Boolean = False

    ''' <summary>
    ''' These are Shared fields, not constants, so any code can reassign them. PROPERTY_LONGTYPE and
    ''' PROPERTY_NC share the value 0.
    ''' </summary>
    Public Shared PROPERTY_LONGTYPE As Integer = 0

    Public Shared PROPERTY_STRINGTYPE As Integer = 1

    Public Shared PROPERTY_NC As Integer = 0

    Public Shared PROPERTY_READ As Integer = 1

    Public Shared PROPERTY_WRITE As Integer = 2

    Public Property RegValueData() As String
        Get
            Return mvarRegValueData
        End Get
        Set(ByVal Value As String)
            mvarRegValueData = Value
        End Set
    End Property

    Public Overridable Sub SavePropInReg()

    End Sub

    '**************************
    ' Description des attributs
    '**************************
    Public Property RegValue() As String
        Get
            Return mvarRegValue
        End Get
        Set(ByVal Value As String)
            mvarRegValue = Value
        End Set
    End Property

    Public Property RegKeyValue() As String
        Get
            Return mvarRegKey
        End Get
        Set(ByVal Value As String)
            mvarRegKey = Value
        End Set
    End Property

    Public Sub ReadReg()
        Try
            ' CreateSubKey opens the key or creates it when missing, so even a read can leave an
            ' empty key behind. A missing value makes GetValue return Nothing, and RegValueData
            ' then becomes Nothing.
            Dim hKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(mvarRegKey)

            mvarRegValueData = CType(hKey.GetValue(mvarRegValue), String)
            hKey.Close()
        Catch ex As Exception

        End Try

    End Sub

    Protected Sub SaveReg(ByVal valdata As Object)
        Try
            ' SetValue picks the registry kind from the object's runtime type. SaveReg(5) stores a
            ' DWORD 5, while SaveReg("5") stores a string.
            Using hKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(mvarRegKey)

                hKey.SetValue(mvarRegValue, valdata)
            End Using
        Catch ex As Exception

        End Try

    End Sub

    Public Sub SaveReg()
        Try
            Using hKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(mvarRegKey)

                ' If RegValueData is Nothing, SetValue throws, the catch swallows the exception,
                ' and nothing is written.
                hKey.SetValue(mvarRegValue, mvarRegValueData)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    Public Sub New()
        mvarbIsWrite = False
    End Sub

    Public Sub New(ByVal sRegKey As String, ByVal sRegValue As String, ByVal sRegValueData As String, ByVal bIsWrite As Boolean)
        mvarRegKey = sRegKey
        mvarRegValue = sRegValue
        mvarRegValueData = sRegValueData
        mvarbIsWrite = bIsWrite
    End Sub

    Public Sub New(ByVal sRegKey As String, ByVal sRegValue As String, ByVal bIsWrite As Boolean)
        mvarRegKey = sRegKey
        mvarRegValue = sRegValue
        mvarbIsWrite = bIsWrite
    End Sub

    ''' <summary>
    ''' With no Return statement, the base version returns 0, which equals PROPERTY_LONGTYPE.
    ''' </summary>
    Public Overridable Function GetCsType() As Integer

    End Function
    Public Overridable Sub Dump()


    End Sub

    Public Property Availability() As Integer
        Get
            Return mvarAvailability
        End Get
        Set(ByVal Value As Integer)
            mvarAvailability = Value
        End Set
    End Property

    Public Property IsWriteToReg() As Boolean
        Get
            Return mvarbIsWrite
        End Get
        Set(ByVal Value As Boolean)
            mvarbIsWrite = Value
        End Set
    End Property

End Class

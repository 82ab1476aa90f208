' Wraps a phone-service call record (AcdCalling) in a COM-visible class that presents its calling
' number, id, group number, group name and time as read-only properties. The Shadows properties
' hide the writable base members, so values only change through SetFromBase. The constructor that
' takes a source fills the new object by calling SetFromBase.
Option Explicit On

Imports System.Runtime.InteropServices
Imports ValtaZa.PhoneService

<ComClass(AcdCall.ClassId, AcdCall.InterfaceId, AcdCall.EventsId)> _
<ComVisible(True)> _
Public Class AcdCall
    Inherits AcdCalling

    Friend Const ClassId As String = "B9F142FC-C92A-46ad-99DF-5B5B39711DFC"
    Friend Const InterfaceId As String = "CE428984-0FBF-4542-BC4E-4CDE477A3C89"
    Friend Const EventsId As String = "829E6554-6D5D-4f96-8074-2C1C61E5CADC"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal Src As AcdCalling)
        MyBase.New()
        Me.SetFromBase(Src)
    End Sub

    Public Shadows ReadOnly Property Calling() As String
        Get
            Return MyBase.calling
        End Get
    End Property

    Public Shadows ReadOnly Property Id() As Integer
        Get
            ' CInt converts the base value, and a value outside Integer range would raise
            ' OverflowException.
            Return CInt(MyBase.id)
        End Get
    End Property

    Public Shadows ReadOnly Property GroupNumber() As String
        Get
            Return MyBase.groupNumber
        End Get
    End Property

    Public Shadows ReadOnly Property GroupName() As String
        Get
            Return MyBase.groupName
        End Get
    End Property

    Public Shadows ReadOnly Property Time() As Integer
        Get
            Return CInt(MyBase.time)
        End Get
    End Property

    <ComVisible(False)> _
    Public Function SetFromBase(ByVal Src As AcdCalling) As Boolean
        Dim retVal As Boolean = False

        If Not Src Is Nothing Then
            If MyBase.calling <> Src.calling Then
                MyBase.calling = Src.calling
                retVal = True
            End If

            If MyBase.groupName <> Src.groupName Then
                MyBase.groupName = Src.groupName
                retVal = True
            End If

            If MyBase.groupNumber <> Src.groupNumber Then
                MyBase.groupNumber = Src.groupNumber
                retVal = True
            End If

            If MyBase.id <> Src.id Then
                MyBase.id = Src.id
                retVal = True
            End If

            If MyBase.time <> Src.time Then
                MyBase.time = Src.time
                retVal = True
            End If
        Else
            ' A Nothing source clears every member but still returns False, even when the cleared
            ' values were not empty.
            MyBase.calling = ""
            MyBase.groupName = ""
            MyBase.groupNumber = ""
            MyBase.id = 0
            MyBase.time = 0
        End If

        Return retVal
    End Function

End Class

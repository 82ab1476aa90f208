' Holds a site's devices in an ArrayList and reports changes through the Added, Deleted and
' Modified events. AddDevice and RemoveDevice raise their own events after changing the list. The
' DoDevice methods let outside code raise the same events without touching the list; the local
' listener uses this for Modified. For Each runs through a private enumerator that indexes the
' live list. GetDevices returns an array copy of the references.
Imports AocCommon
Imports MeAssembly = AocCommon.Assembly

Namespace Supervision

#Region "DeviceCollection"
    Public Class DeviceCollection
        Implements IEnumerable

#Region "DeviceEnumerator"
        ''' <summary>
        ''' Reads the outer collection's private list directly and keeps only a position. It does no
        ''' change check, so the list can change during a For Each and later items then shift under
        ''' the index.
        ''' </summary>
        Private Class DeviceEnumerator
            Implements IEnumerator

            Private m_Collection As DeviceCollection
            Private m_Index As Integer

            Public Sub New(ByVal collection As DeviceCollection)
                MyBase.New()
                m_Collection = collection
                m_Index = -1
            End Sub

            Public ReadOnly Property Current() As Object Implements IEnumerator.Current
                Get
                    ' Before the first MoveNext (index -1) or after MoveNext returns False (index
                    ' = Count), ArrayList.Item throws ArgumentOutOfRangeException.
                    Return m_Collection.m_Device.Item(m_Index)
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                m_Index += 1
                ' The index is advanced before the test, so the first call moves from -1 to 0.
                ' With two devices the calls return True, True, then False.
                If m_Index >= m_Collection.m_Device.Count Then
                    Return False
                End If
                Return True
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                m_Index = -1
            End Sub

        End Class
#End Region

#Region "Declarations"
        'Events
        Public Event Added(ByVal sender As Object, ByVal e As DeviceEventArgs)
        Public Event Deleted(ByVal sender As Object, ByVal e As DeviceEventArgs)
        Public Event Modified(ByVal sender As Object, ByVal e As DeviceEventArgs)

        ' Members
        Private m_MySite As Site

        'Objects
        Private m_Device As New ArrayList
        ''' <summary>
        ''' Last count seen by the Count property, used only to decide whether to log. It starts at
        ''' 0, so reading an empty collection logs nothing.
        ''' </summary>
        Private m_Count As Integer

#End Region

#Region "Constructors"
        Public Sub New(ByVal site As Site)
            MyBase.New()
            m_MySite = site
        End Sub
#End Region

#Region "Public Methods"
        Public Sub DoDeviceAdded(ByVal e As DeviceEventArgs)
            RaiseEvent Added(Me, e)
        End Sub

        Public Sub DoDeviceDeleted(ByVal e As DeviceEventArgs)
            RaiseEvent Deleted(Me, e)
        End Sub

        Public Sub DoDeviceModified(ByVal e As DeviceEventArgs)
            RaiseEvent Modified(Me, e)
        End Sub

#End Region

#Region "Public Properties"

        Public ReadOnly Property Site() As Site
            Get
                Return Me.m_MySite
            End Get
        End Property

#End Region

#Region "Device Methods"
        Public Sub AddDevice(ByVal device As Device)
            ' Duplicates are not checked, and Nothing is accepted. Added fires after the device is
            ' already in the list.
            m_Device.Add(device)
            RaiseEvent Added(Me, New DeviceEventArgs(device))
        End Sub

        Public Function ContainsDevice(ByVal device As Device) As Boolean
            Return m_Device.Contains(device)
        End Function

        Public Sub RemoveDevice(ByVal device As Device)
            ' A Nothing device returns early and raises no event.
            If IsNothing(device) Then
                Exit Sub
            End If
            ' ArrayList.Remove removes only the first equal entry and does nothing if there is
            ' none, yet Deleted is still raised below.
            m_Device.Remove(device)
            RaiseEvent Deleted(Me, New DeviceEventArgs(device))
        End Sub

        Public Function GetDevices() As Device()
            ' The upper bound is Count - 1. An empty list gives devices(-1), a zero-length array
            ' rather than Nothing.
            Dim devices(Me.m_Device.Count - 1) As Device
            m_Device.CopyTo(devices, 0)
            Return devices
        End Function

        Public Sub ClearDevices()
            ' Clearing raises no Deleted events, so subscribers are not told which devices left.
            m_Device.Clear()
        End Sub

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return New DeviceEnumerator(Me)
        End Function

#End Region

#Region "Public Properties"
        Public ReadOnly Property Count() As Integer
            Get
                Dim currentCount As Integer
                currentCount = m_Device.Count

                ' Logs only when the count differs from the last read. For example, going from 0
                ' to 3 devices logs "count = 3", and a second read at 3 logs nothing.
                If currentCount <> m_Count Then
                    m_Count = currentCount

                    MyGLog.Add(MeAssembly.sv_dial, Severity.sv_debug, Category.debug, "Timer Ext -> count = " + CStr(currentCount) + "(" + CStr(TimeOfDay) + ")")
                End If

                Return m_Device.Count
            End Get
        End Property
#End Region

    End Class
#End Region

End Namespace

Imports System.IO
Imports System.Xml

' Stand-in for the Central Services server and its client library. The network (its nodes, their
' users and languages, the PBX release) is read from one XML data file, e.g. centralservices.xml.
' The file is watched while the object lives: a node that appears in it or leaves it raises
' nodeAddedEventHandler or nodeDeletedEventHandler. Functions return 0 on success, 1 on failure.
Public Class CaocCentralServices

    Public Event nodeAddedEventHandler(ByVal sender As Object, ByVal e As NodeEventArgs)
    Public Event nodeDeletedEventHandler(ByVal sender As Object, ByVal e As NodeEventArgs)

    ' Protocol given by GetConnectionParameters
    Private Const ProtocolHttp As Integer = 0
    Private Const ProtocolHttps As Integer = 1

    Private m_DataFile As String
    ' Nodes of the last good read in file order, Nothing before it. A node keeps its object
    ' across reads (matched by Guid), so a node handed out earlier sees the new data.
    Private m_Nodes As ArrayList
    Private m_Release As Integer
    Private m_Lock As New Object
    Private WithEvents m_Watcher As FileSystemWatcher

    ' The data file is the one named by the environment variable AOCCS_DATA.
    Public Sub New()
        Me.New(Environment.GetEnvironmentVariable("AOCCS_DATA"))
    End Sub

    Public Sub New(ByVal dataFile As String)
        m_DataFile = Path.GetFullPath(dataFile)
        Load()
        m_Watcher = New FileSystemWatcher(Path.GetDirectoryName(m_DataFile), Path.GetFileName(m_DataFile))
        m_Watcher.EnableRaisingEvents = True
    End Sub

    Public Function GetNetworkGlobalProperties(ByRef network As CSNetwork) As Integer
        Return GetNetworkGlobalProperties(False, network)
    End Function

    ' localOnly: the network holds the local node(s) only.
    Public Function GetNetworkGlobalProperties(ByVal localOnly As Boolean, ByRef network As CSNetwork) As Integer
        Dim nodes As ArrayList = m_Nodes
        If nodes Is Nothing Then Return 1
        If localOnly Then
            nodes = New ArrayList
            For Each node As CSNode In m_Nodes
                If node.IsLocal Then nodes.Add(node)
            Next
        End If
        network = New CSNetwork(nodes)
        Return 0
    End Function

    ' Address and port of the local node: its HTTPS port unless that is -1, else its HTTP port.
    Public Function GetConnectionParameters(ByRef ipAddress As String, ByRef port As Integer, ByRef protocol As Integer) As Integer
        If m_Nodes Is Nothing Then Return 1
        For Each node As CSNode In m_Nodes
            If node.IsLocal Then
                ipAddress = node.Element.GetAttribute("IPaddress")
                port = CInt(node.Element.GetAttribute("HttpsPort"))
                protocol = ProtocolHttps
                If port = -1 Then
                    port = CInt(node.Element.GetAttribute("HttpPort"))
                    protocol = ProtocolHttp
                End If
                Return 0
            End If
        Next
        Return 1
    End Function

    Public Function GetOxoRelease(ByRef release As Integer) As Integer
        If m_Nodes Is Nothing Then Return 1
        release = m_Release
        Return 0
    End Function

    ' Reads the data file again; fails when it cannot be read or no longer holds the node.
    Public Function ReReadNodeProfile(ByVal nodeGuid As String) As Integer
        If Not Load() Then Return 1
        For Each node As CSNode In m_Nodes
            If node.Guid = nodeGuid Then Return 0
        Next
        Return 1
    End Function

    ' Reads the data file, then raises nodeDeletedEventHandler for each node gone from it and
    ' nodeAddedEventHandler for each new one. False when the file cannot be read.
    Private Function Load() As Boolean
        SyncLock m_Lock
            Dim doc As New XmlDocument
            Try
                ' Shared so that whoever edits the file is not refused while it is read
                Using fs As New FileStream(m_DataFile, FileMode.Open, FileAccess.Read, FileShare.ReadWrite Or FileShare.Delete)
                    doc.Load(fs)
                End Using
            Catch ex As Exception
                Return False
            End Try

            Dim gone As New ArrayList
            If Not m_Nodes Is Nothing Then gone.AddRange(m_Nodes)
            Dim added As New ArrayList
            Dim nodes As New ArrayList
            For Each el As XmlElement In doc.DocumentElement.SelectNodes("node")
                Dim node As CSNode = Nothing
                For Each n As CSNode In gone
                    If n.Guid = el.GetAttribute("Guid") Then node = n
                Next
                If node Is Nothing Then
                    node = New CSNode
                    added.Add(node)
                Else
                    gone.Remove(node)
                End If
                node.Element = el
                nodes.Add(node)
            Next
            m_Release = CInt(doc.DocumentElement.GetAttribute("release"))
            m_Nodes = nodes

            For Each node As CSNode In gone
                RaiseEvent nodeDeletedEventHandler(Me, New NodeEventArgs(node.Guid))
            Next
            For Each node As CSNode In added
                RaiseEvent nodeAddedEventHandler(Me, New NodeEventArgs(node.Guid))
            Next
        End SyncLock
        Return True
    End Function

    Private Sub m_Watcher_Changed(ByVal sender As Object, ByVal e As FileSystemEventArgs) Handles m_Watcher.Changed, m_Watcher.Created, m_Watcher.Renamed
        Load()
    End Sub

End Class

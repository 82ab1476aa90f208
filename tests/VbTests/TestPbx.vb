Imports System.IO
Imports System.Threading
Imports ValtaZa

' The PBX stand-in, started once in this process on the port of the central services' local
' node, and the sessions and lines the tests open on it.
Friend Module TestPbx
    Public Const Port As String = "8090"
    Private m_server As OxoServer.PbxServer

    Public ReadOnly Property Server As OxoServer.PbxServer
        Get
            If m_server Is Nothing Then
                m_server = New OxoServer.PbxServer(CInt(Port), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "users.xml"))
                m_server.Start()
            End If
            Return m_server
        End Get
    End Property

    Public Function NewSession() As Session
        Dim unused As Object = Server
        Dim s As New Session
        s.CentralServices = New AocCS.CaocCentralServices(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "centralservices.xml"))
        s.ExtensionItems.Hostname = "127.0.0.1"
        s.ExtensionItems.Port = Port
        s.ExtensionItems.PortType = 0
        s.ExtensionItems.EvtPort = Port
        s.ExtensionItems.EvtPortType = 0
        Return s
    End Function

    ' Logs a line in on a new session.
    Public Function Line(ByVal login As String, ByVal password As String) As ExtensionItem
        Dim ext As ExtensionItem = Nothing
        NewSession().ExtensionItems.Add(login, password, ext)
        Return ext
    End Function

    ' Waits up to five seconds for a condition that an event sets.
    Public Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(5)
        Do Until condition()
            If DateTime.Now > limit Then Return False
            Thread.Sleep(20)
        Loop
        Return True
    End Function
End Module

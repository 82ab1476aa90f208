Imports System.IO
Imports System.Threading
Imports ValtaZa

' The PBX stand-in, started once in this process (port PBX_TEST_PORT, default 8090), the central
' services' data with the local node on that port and the remote one on the next, and the
' sessions and lines the tests open on it.
Friend Module TestPbx
    Public ReadOnly Port As String = If(Environment.GetEnvironmentVariable("PBX_TEST_PORT"), "8090")
    Private m_server As OxoServer.PbxServer
    Private m_centralServicesData As String

    Public ReadOnly Property CentralServicesData As String
        Get
            If m_centralServicesData Is Nothing Then
                m_centralServicesData = Path.Combine(Path.GetTempPath(), "centralservices-" & Port & ".xml")
                File.WriteAllText(m_centralServicesData, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "centralservices.xml")) _
                    .Replace("""8090""", """" & Port & """").Replace("""8091""", """" & (CInt(Port) + 1) & """"))
            End If
            Return m_centralServicesData
        End Get
    End Property

    Public ReadOnly Property Server As OxoServer.PbxServer
        Get
            If m_server Is Nothing Then
                m_server = New OxoServer.PbxServer(CInt(Port), Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "users.xml"))
                m_server.Start()
                If Environment.GetEnvironmentVariable("PBX_TEST_TRACE") IsNot Nothing Then System.Diagnostics.Trace.Listeners.Add(New System.Diagnostics.ConsoleTraceListener())
            End If
            Return m_server
        End Get
    End Property

    ' A session whose central services report that PBX release (the sample data's when 0).
    Public Function NewSession(Optional ByVal release As Integer = 0) As Session
        Dim unused As Object = Server
        Dim s As New Session
        Dim data As String = CentralServicesData
        If release <> 0 Then
            data = Path.Combine(Path.GetTempPath(), "centralservices-" & Port & "-" & release & ".xml")
            File.WriteAllText(data, File.ReadAllText(CentralServicesData).Replace("release=""700""", "release=""" & release & """"))
        End If
        s.CentralServices = New AocCS.CaocCentralServices(data)
        s.ExtensionItems.Hostname = "127.0.0.1"
        s.ExtensionItems.Port = Port
        s.ExtensionItems.PortType = 0
        s.ExtensionItems.EvtPort = Port
        s.ExtensionItems.EvtPortType = 0
        Return s
    End Function

    ' Logs a line in on a new session.
    Public Function Line(ByVal login As String, ByVal password As String, Optional ByVal release As Integer = 0) As ExtensionItem
        Dim ext As ExtensionItem = Nothing
        NewSession(release).ExtensionItems.Add(login, password, ext)
        Return ext
    End Function

    ' Waits for a condition that an event sets, five seconds unless told.
    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 5) As Boolean
        Dim limit As DateTime = DateTime.Now.AddSeconds(seconds)
        Do Until condition()
            If DateTime.Now > limit Then Return False
            Thread.Sleep(20)
        Loop
        Return True
    End Function
End Module

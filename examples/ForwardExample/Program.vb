Imports System.Diagnostics
Imports ValtaZa

' A client of the library: opens a Session on a running PBX, adds a line, monitors it, sets an
' unconditional forward and prints the PropertyChange events that come back, with the library's
' log lines on the console.
' ForwardExample.exe <host> <port> <login> <password> <forward number> [central services data]
Module Program
    Private WithEvents m_line As ExtensionItem

    Sub Main(ByVal args As String())
        Trace.Listeners.Add(New ConsoleTraceListener())
        Dim session As New Session
        session.CentralServices = New AocCS.CaocCentralServices(If(args.Length > 5, args(5), IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "centralservices.xml")))
        session.ExtensionItems.Hostname = args(0)
        session.ExtensionItems.Port = args(1)
        session.ExtensionItems.EvtPort = args(1)
        session.ExtensionItems.Add(args(2), args(3), m_line)
        If m_line Is Nothing Then
            Console.WriteLine("Login refused")
            Return
        End If
        m_line.Monitor(ExtensionItem.aocMonitorModes.DiallerInSysTray)
        Threading.Thread.Sleep(2000)
        m_line.UncondForward = args(4)
        Threading.Thread.Sleep(2000)
        m_line.MonitorStop()
    End Sub

    Private Sub OnPropertyChange(ByRef p As ExtensionItem.aocExtensionProperties, ByRef value As Object) Handles m_line.PropertyChange
        Console.WriteLine("PropertyChange " & p.ToString() & " = " & Convert.ToString(value))
    End Sub
End Module

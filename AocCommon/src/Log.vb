Imports System.Diagnostics
Imports Microsoft.Practices.EnterpriseLibrary.Logging
Imports Lormevan.Telephony.Pimphony.Logging.Formatters

' The application logger. Each line becomes a LogEntry, is formatted by AocFormatter and is
' written to System.Diagnostics.Trace, so the host application's trace listeners receive it.
Public Class Log

    Private Shared ReadOnly Formatter As AocFormatter = NewFormatter()

    Private Shared Function NewFormatter() As AocFormatter
        Dim f As New AocFormatter
        f.Initialize(New LoggingConfigurationView)
        Return f
    End Function

    Public Sub Add(ByVal asm As Assembly, ByVal sev As Severity, ByVal cat As Category, ByVal msg As String)
        Dim entry As New LogEntry
        entry.TimeStamp = DateTime.Now
        entry.Title = asm.ToString()
        entry.Category = cat.ToString()
        entry.Message = msg
        Select Case sev
            Case Severity.Error
                entry.Severity = Microsoft.Practices.EnterpriseLibrary.Logging.Severity.Error
            Case Severity.Warning
                entry.Severity = Microsoft.Practices.EnterpriseLibrary.Logging.Severity.Warning
            Case Severity.Information
                entry.Severity = Microsoft.Practices.EnterpriseLibrary.Logging.Severity.Information
            Case Else
                entry.Severity = Microsoft.Practices.EnterpriseLibrary.Logging.Severity.Unspecified
        End Select
        SyncLock Formatter
            Trace.WriteLine(Formatter.Format(entry))
        End SyncLock
    End Sub

    ' Starts a titled block of log lines.
    Public Sub AddSeparator(ByVal asm As Assembly, ByVal sev As Severity, ByVal cat As Category, ByVal title As String)
        Add(asm, sev, cat, "==== " & title & " ====")
    End Sub

    ' Closes the block.
    Public Sub AddSeparatorEnd(ByVal asm As Assembly, ByVal sev As Severity, ByVal cat As Category)
        Add(asm, sev, cat, "==== end ====")
    End Sub

    ' Logs one named value inside a block.
    Public Sub AddParameter(ByVal asm As Assembly, ByVal sev As Severity, ByVal cat As Category, ByVal ctx As Context, ByVal paramName As String, ByVal label As String, ByVal value As String)
        Add(asm, sev, cat, label & " (" & paramName & ") = " & value)
    End Sub

End Class

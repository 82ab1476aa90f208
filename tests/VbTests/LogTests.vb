Imports System.Diagnostics
Imports System.IO

Public Class LogTests

    ' Runs the action with a trace listener attached and returns what it received.
    Friend Shared Function Captured(ByVal action As Action) As String
        Dim writer As New StringWriter
        Dim listener As New TextWriterTraceListener(writer)
        ' Trace.Listeners is shared by the whole process, so the listener is removed in Finally
        ' even when the action throws.
        Trace.Listeners.Add(listener)
        Try
            action()
        Finally
            Trace.Listeners.Remove(listener)
        End Try
        ' The flush happens after removal, so buffered text reaches the writer before it is read.
        listener.Flush()
        Return writer.ToString()
    End Function

    <Fact>
    Public Sub AddReachesTraceListenersAsFormattedLine()
        Dim text As String = Captured(Sub() Call New AocCommon.Log().Add(AocCommon.Assembly.Dial, AocCommon.Severity.Info, AocCommon.Category.Function_i_do, "call made"))
        ' Timestamp with milliseconds after a comma, then padded columns: assembly to 13
        ' characters ("Dial" plus 9 spaces), a 5-character severity, and category to 21 characters
        ' ("Function_i_do" plus 8 spaces).
        Assert.Matches("^\d{4}/\d\d/\d\d \d\d:\d\d:\d\d,\d{3} \| Dial {9}\| Info\. \| Function_i_do {8}\| call made\r?\n$", text)
    End Sub

    <Fact>
    Public Sub EveryNameOfALevelGetsItsLabelAndRawNumbersStayMeaningful()
        Dim log As New AocCommon.Log
        Dim text As String = Captured(Sub()
                                          log.Add(AocCommon.Assembly.Telephony, AocCommon.Severity.Errore, AocCommon.Category.XmlSrv, "a")
                                          log.Add(AocCommon.Assembly.Telephony, AocCommon.Severity.Allarme, AocCommon.Category.XmlSrv, "b")
                                          ' Each severity name maps to a five-character label:
                                          ' Errore to "Error", Allarme to "Warn.", sv_debug to
                                          ' "Unsp.".
                                          log.Add(AocCommon.Assembly.Telephony, AocCommon.Severity.sv_debug, AocCommon.Category.XmlSrv, "c")
                                          ' Raw numbers still resolve. Assembly 3 is ValtaZa,
                                          ' severity 1 is "Info." and 3 is "Error", category 4 is
                                          ' Trace and 5 is Unexpected.
                                          log.Add(3, 1, 4, "d")
                                          log.Add(3, 3, 5, "e")
                                      End Sub)
        Assert.Contains("| Error | XmlSrv", text)
        Assert.Contains("| Warn. | XmlSrv", text)
        Assert.Contains("| Unsp. | XmlSrv", text)
        Assert.Contains("| ValtaZa      | Info. | Trace                | d", text)
        Assert.Contains("| ValtaZa      | Error | Unexpected           | e", text)
    End Sub

    <Fact>
    Public Sub SeparatorsAndParametersAreLines()
        Dim log As New AocCommon.Log
        Dim text As String = Captured(Sub()
                                          log.AddSeparator(AocCommon.Assembly.SITE_SUPERVISION, AocCommon.Severity.DEBUG, AocCommon.Category.INFO_3, "Proxy")
                                          log.AddParameter(AocCommon.Assembly.SITE_SUPERVISION, AocCommon.Severity.DEBUG, AocCommon.Category.INFO_3, AocCommon.Context.NONE, "Address", "Proxy address", "http://p:8080")
                                          log.AddSeparatorEnd(AocCommon.Assembly.SITE_SUPERVISION, AocCommon.Severity.DEBUG, AocCommon.Category.INFO_3)
                                      End Sub)
        ' Trim drops the final newline, so splitting on LF gives exactly three lines. TrimEnd
        ' below removes any CR.
        Dim lines() As String = text.Trim().Split(ControlChars.Lf)
        Assert.Equal(3, lines.Length)
        Assert.EndsWith("| ==== Proxy ====", lines(0).TrimEnd())
        ' A parameter line reads "label (name) = value".
        Assert.EndsWith("| Proxy address (Address) = http://p:8080", lines(1).TrimEnd())
        Assert.EndsWith("| ==== end ====", lines(2).TrimEnd())
    End Sub

End Class

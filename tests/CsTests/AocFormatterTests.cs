/*
 * Checks that AocFormatter turns a LogEntry into one line of timestamp, title, severity, category
 * and message joined by " | ", by formatting entries built with a fixed timestamp and comparing
 * the output.
 */
using System;
using Lormevan.Telephony.Pimphony.Logging.Formatters;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using Xunit;

public class AocFormatterTests
{
    static LogEntry Entry(string title, Severity severity, string category, string message) => new LogEntry
    {
        TimeStamp = new DateTime(2024, 3, 7, 9, 5, 2, 45),
        Title = title,
        Severity = severity,
        Category = category,
        Message = message
    };

    [Fact]
    public void FormatsOneAlignedLine()
    {
        var formatter = new AocFormatter();
        formatter.Initialize(new LoggingConfigurationView());
        // Title "Dial" is padded to 12 characters and the 13-character category to 20 before each
        // separator.
        Assert.Equal("2024/03/07 09:05:02,045 | Dial         | Info. | Function_i_do        | call made",
            formatter.Format(Entry("Dial", Severity.Information, "Function_i_do", "call made")));
    }

    [Fact]
    public void LabelsEachSeverityInFiveCharacters()
    {
        // This test never calls Initialize, so Format is expected to work without it.
        var formatter = new AocFormatter();
        Assert.Contains(" | Error | ", formatter.Format(Entry("T", Severity.Error, "C", "m")));
        Assert.Contains(" | Warn. | ", formatter.Format(Entry("T", Severity.Warning, "C", "m")));
        Assert.Contains(" | Unsp. | ", formatter.Format(Entry("T", Severity.Unspecified, "C", "m")));
    }

    [Fact]
    public void KeepsLongFieldsWholeAndStartsEachLineAfresh()
    {
        var formatter = new AocFormatter();
        formatter.Initialize(new LoggingConfigurationView());
        // This first call on the same instance checks that its output does not carry into the next
        // line.
        formatter.Format(Entry("First", Severity.Error, "C", "first"));
        string line = formatter.Format(Entry("SITE_SUPERVISION", Severity.Information, "A category longer than twenty", "second"));
        // Fields longer than their padding width are kept whole, not cut.
        Assert.Equal("2024/03/07 09:05:02,045 | SITE_SUPERVISION | Info. | A category longer than twenty | second", line);
        // A null title is expected to throw rather than print as empty.
        Assert.Throws<NullReferenceException>(() => formatter.Format(Entry(null, Severity.Error, "C", "m")));
    }
}

// Replacement for the Enterprise Library 1.x logging types that AocFormatter uses: the logging
// configuration view, the log entry with a single string category, its severity, and the
// formatter interface. Members called only.
using System;
using Microsoft.Practices.EnterpriseLibrary.Configuration;

namespace Microsoft.Practices.EnterpriseLibrary.Logging
{
    public enum Severity
    {
        Unspecified,
        Information,
        Warning,
        Error
    }

    public class LoggingConfigurationView : ConfigurationView
    {
    }

    public class LogEntry
    {
        public DateTime TimeStamp;
        public string Title;
        public Severity Severity;
        public string Category;
        public string Message;
    }
}

namespace Microsoft.Practices.EnterpriseLibrary.Logging.Formatters
{
    public interface ILogFormatter
    {
        string Format(LogEntry log);
    }
}

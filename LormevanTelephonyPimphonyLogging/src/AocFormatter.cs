/*
 * Turns a LogEntry into one pipe-separated text line. Initialize stores the logging configuration
 * view and prepares an empty buffer. Format then writes a zero-padded timestamp, the title padded
 * to 12 columns, a five-letter severity tag, the category padded to 20 columns and the message.
 */
using System.Text;
using Microsoft.Practices.EnterpriseLibrary.Configuration;
using Microsoft.Practices.EnterpriseLibrary.Logging;
using Microsoft.Practices.EnterpriseLibrary.Logging.Formatters;

namespace Lormevan.Telephony.Pimphony.Logging.Formatters
{
    public class AocFormatter : ConfigurationProvider, ILogFormatter
    {
        private StringBuilder bufferBuilder;

        public override void Initialize(ConfigurationView configurationView)
        {
            configView = (LoggingConfigurationView)configurationView;
            InitializeBuffer();
        }

        private void InitializeBuffer()
        {
            bufferBuilder = new StringBuilder();
        }

        public virtual string Format(LogEntry log)
        {
            // An empty buffer, as left by Initialize, is reused; once it holds an earlier line, a
            // new builder is made so old text never leaks into this entry.
            if (bufferBuilder == null || bufferBuilder.Length != 0)
            {
                bufferBuilder = new StringBuilder(100);
            }

            // Month, day and time parts are zero-padded, so 4 ms past 09:05:07 on 2 March gives
            // 03/02 09:05:07,004.
            bufferBuilder.Append(log.TimeStamp.Year.ToString());
            bufferBuilder.Append("/");
            bufferBuilder.Append(log.TimeStamp.Month.ToString("00"));
            bufferBuilder.Append("/");
            bufferBuilder.Append(log.TimeStamp.Day.ToString("00"));

            bufferBuilder.Append(" ");
            bufferBuilder.Append(log.TimeStamp.Hour.ToString("00"));
            bufferBuilder.Append(":");
            bufferBuilder.Append(log.TimeStamp.Minute.ToString("00"));
            bufferBuilder.Append(":");
            bufferBuilder.Append(log.TimeStamp.Second.ToString("00"));
            bufferBuilder.Append(",");
            bufferBuilder.Append(log.TimeStamp.Millisecond.ToString("000"));

            bufferBuilder.Append(" | ");
            bufferBuilder.Append(log.Title);
            // A title like "Call" gets 8 trailing spaces; titles of 12 or more characters are not
            // cut, so later columns shift.
            if (log.Title.Length < 12)
                bufferBuilder.Append(' ', 12 - log.Title.Length);

            // Each tag is five characters wide to keep the category column aligned; any other
            // severity gets Unsp.
            switch (log.Severity)
            {
                case Severity.Error:
                    bufferBuilder.Append(" | Error | ");
                    break;
                case Severity.Information:
                    bufferBuilder.Append(" | Info. | ");
                    break;
                case Severity.Warning:
                    bufferBuilder.Append(" | Warn. | ");
                    break;
                default:
                    bufferBuilder.Append(" | Unsp. | ");
                    break;
            }

            bufferBuilder.Append(log.Category);
            // Categories over 20 characters are appended whole, without truncation.
            if (log.Category.Length < 20)
                bufferBuilder.Append(' ', 20 - log.Category.Length);
            bufferBuilder.Append(" | ");

            bufferBuilder.Append(log.Message);

            return bufferBuilder.ToString();
        }

        /// <summary>
        /// Set only in Initialize; Format never reads it.
        /// </summary>
        private LoggingConfigurationView configView = null;

    }
}

// Stand-in for Prism 4 (Microsoft.Practices.Prism.Logging): the logger interface, its category and priority,
// and TextLogger, which writes each entry as one line to a text writer (the console by default).
using System;
using System.Globalization;
using System.IO;

namespace Microsoft.Practices.Prism.Logging
{
    public enum Category
    {
        Debug,
        Exception,
        Info,
        Warn
    }

    public enum Priority
    {
        None = 0,
        High = 1,
        Medium,
        Low
    }

    public interface ILoggerFacade
    {
        void Log(string message, Category category, Priority priority);
    }

    public class TextLogger : ILoggerFacade, IDisposable
    {
        private readonly TextWriter m_Writer;

        public TextLogger()
            : this(Console.Out)
        {
        }

        public TextLogger(TextWriter writer)
        {
            if (writer == null)
            {
                throw new ArgumentNullException("writer");
            }
            this.m_Writer = writer;
        }

        public void Log(string message, Category category, Priority priority)
        {
            var messageToLog = string.Format(CultureInfo.InvariantCulture, "{1}: {2}. Priority: {3}. Timestamp:{0:u}.",
                DateTime.Now, category.ToString().ToUpper(CultureInfo.InvariantCulture), message, priority);
            this.m_Writer.WriteLine(messageToLog);
            this.m_Writer.Flush();
        }

        public void Dispose()
        {
            // Console.Out is left open here, whereas the Prism 4 TextLogger disposes whatever
            // writer it was given.
            if (this.m_Writer != Console.Out)
            {
                this.m_Writer.Dispose();
            }
        }
    }
}

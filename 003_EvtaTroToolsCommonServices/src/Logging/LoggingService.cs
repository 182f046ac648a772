using System;
using System.Diagnostics;

namespace EvtaTro.Tools.Common.Services.Logging
{
    /// <summary>
    /// The tools' log: messages and exceptions go to the trace listeners of the hosting program.
    /// </summary>
    public class LoggingService
    {
        public static LoggingService Instance { get; } = new LoggingService();

        public void Log(Exception exception)
        {
            Log(exception.ToString());
        }

        public void Log(string message)
        {
            Trace.WriteLine(DateTime.Now.ToString("s") + " " + message);
        }
    }
}

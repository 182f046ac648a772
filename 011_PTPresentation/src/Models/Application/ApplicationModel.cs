using System;
using System.Diagnostics;

namespace PTPresentation.Models.Application
{
    /// <summary>
    /// The application services as the presentation's view models reach them: inside
    /// PTPresentation the name Models.Application.ApplicationModel binds here. The program's own
    /// message box is not visible to this library, so debug notes go to the trace listeners.
    /// </summary>
    public static class ApplicationModel
    {
        public static readonly DebugMessages AppMsgBox = new DebugMessages();

        public class DebugMessages
        {
            public void DebugMsg(Exception ex, string context)
            {
                Trace.WriteLine(context + ": " + ex);
            }
        }
    }
}

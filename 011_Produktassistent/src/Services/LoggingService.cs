using System.Diagnostics;
using ViewModels.Services.Logging;

namespace Produktassistent.Services
{
    /// <summary>Writes entries to the event log under their own source.</summary>
    public class LoggingService : ILoggingService
    {
        public void WriteToEventLog(EventLogEntry entry)
        {
            EventLog.WriteEntry(entry.Source, entry.Message, entry.EntryType);
        }
    }
}

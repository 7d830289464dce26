using System;
using System.Diagnostics;

namespace Galtarix.ACService
{
    /// <summary>
    /// The host's logs for its service modules: each entry goes to the console and to the
    /// application event log (under Mono a no-op unless MONO_EVENTLOG_TYPE names a store).
    /// </summary>
    public class ServiceUtil : IServiceUtil
    {
        private readonly string m_strSource;

        public ServiceUtil(string strSource)
        {
            m_strSource = strSource;
        }

        public void WriteEventLogEntryWarning(string strMessage)
        {
            Console.WriteLine("Warning: " + strMessage);
            EventLog.WriteEntry(m_strSource, strMessage, EventLogEntryType.Warning);
        }

        public void WriteCaptureLogEntry(string strSource, int nModule, int nOperation, int nScanModule, int nBatchModule,
            int nSeverity, string strMessage, string strDetail, string strStackTrace)
        {
            string strEntry = string.Format("{0} [{1}, {2}, {3}, {4}, {5}] {6} {7}{8}{9}", strSource, nModule, nOperation,
                nScanModule, nBatchModule, nSeverity, strMessage, strDetail, Environment.NewLine, strStackTrace).TrimEnd();
            Console.WriteLine("Error: " + strEntry);
            EventLog.WriteEntry(m_strSource, strEntry, EventLogEntryType.Error);
        }
    }
}

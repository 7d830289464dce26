using System;
using System.Diagnostics;

namespace Galtarix.SAL.Common
{
    /// <summary>
    /// Writes the licensing messages to the application event log. Where the event log cannot be
    /// written, the message goes to standard error instead.
    /// </summary>
    public static class SAEventLogger
    {
        private const string cm_strSource = "SALicServer";

        public static void WriteErrorToEventLog(string strMessage)
        {
            WriteToEventLog(strMessage, EventLogEntryType.Error);
        }

        public static void WriteToEventLog(string strMessage, EventLogEntryType eType)
        {
            try
            {
                EventLog.WriteEntry(cm_strSource, strMessage, eType);
            }
            catch (Exception)
            {
                Console.Error.WriteLine(eType + ": " + strMessage);
            }
        }
    }
}

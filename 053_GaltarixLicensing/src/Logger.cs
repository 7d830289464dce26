/*
 * Sends log messages either to the licensing settings object, when the environment from
 * LicenseEnvironmentProvider reports IsTotalAgility, or else to System.Diagnostics tracing plus
 * the event log through SAEventLogger. The environment is looked up again on every call, so each
 * message follows the current setting. Separately, LogToFile and AppendLogLine append timestamped
 * lines to a text file and swallow any I/O error, so file logging can never break the caller.
 */
using System;
using System.Diagnostics;
using System.IO;
using Galtarix.SAL.Common;

namespace Galtarix.Licensing
{
    class Logger
    {
        public enum LogType
        {
            Debug = 0, Info, Warning, Error
        }

        public static void Log(Exception ex)
        {
            Log(LogType.Error, ex, ex.Message);
        }

        public static void Log(LogType type, string msg)
        {
            Log(type, null, msg);
        }

        public static void Log(LogType type, Exception ex, string msg)
        {
            ILicensingSettings settings = LicenseEnvironmentProvider.GetEnvironment();
            if (settings.IsTotalAgility)
            {
                settings.Log(type, ex, msg);
            }
            else
            {
                // String concatenation treats a null exception as empty, so messages without an
                // exception stay unchanged; otherwise the exception text is appended directly,
                // with no separator.
                msg = msg + ex;
                switch (type)
                {
                    case LogType.Info:
                        Trace.TraceInformation(msg);
                        SAEventLogger.WriteToEventLog(msg, EventLogEntryType.Information);
                        break;
                    case LogType.Warning:
                        Trace.TraceWarning(msg);
                        SAEventLogger.WriteToEventLog(msg, EventLogEntryType.Warning);
                        break;
                    case LogType.Error:
                        Trace.TraceError(msg);
                        SAEventLogger.WriteToEventLog(msg, EventLogEntryType.Error);
                        break;
                    // Debug messages skip Trace and reach only the event log, where they are
                    // written as Information entries.
                    case LogType.Debug:
                        SAEventLogger.WriteToEventLog(msg, EventLogEntryType.Information);
                        break;
                }
            }
        }
        /// <summary>
        /// Writes only when SAKdbLog is enabled and its FileName has a directory part; for example,
        /// a FileName of D:\logs\kdb.txt gives D:\logs\LicLog.txt, while a bare kdb.txt yields an
        /// empty directory and nothing is written.
        /// </summary>
        public static void LogToFile(string logString, string diskLocation = "C:\\LicLog.txt")
        {
            using (SAKdbLog log = new SAKdbLog())
            {
                if (!SAKdbLog.Enabled || string.IsNullOrEmpty(SAKdbLog.FileName)) return;
                string directory = Path.GetDirectoryName(SAKdbLog.FileName);
                if (string.IsNullOrEmpty(directory)) return;
                string logPath = Path.Combine(directory, "LicLog.txt");
                if (string.IsNullOrEmpty(logPath)) return;
                AppendLogLine(logString, logPath);
            }
        }
        public static string AppendLogLine(string logString, string diskLocation = "C:\\LicLog.txt")
        {
            // DateTime.Now is formatted with the current culture, followed by a single space and
            // the message.
            string entryString = string.Format("{0} {1}", DateTime.Now, (Object)logString);
            try
            {
                using (StreamWriter streamWriter = File.AppendText(diskLocation))
                    streamWriter.WriteLine(entryString);
            }
            catch (Exception)  /*This needs to fail silently so that it doesn't effect the actual normal functionality */
            {
            }
            // The entry string is returned even when the write failed.
            return entryString;
        }
    }
}

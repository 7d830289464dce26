namespace Galtarix.Licensing
{
    using System;
    using System.IO;

    using Galtarix.SAL.Common;

    internal static class ErrorLogger
    {
        internal static void LogException(Exception exception)
        {
            SAEventLogger.WriteErrorToEventLog(exception.ToString());
        }

        /// <summary>
        /// Appends the message, with the time, to the log file. Nothing is written where the
        /// file's folder does not exist on this machine.
        /// </summary>
        internal static void LogMessage(string message, string logFile)
        {
            try
            {
                if (Path.IsPathRooted(logFile) && Directory.Exists(Path.GetDirectoryName(logFile)))
                {
                    File.AppendAllText(logFile, DateTime.Now + ": " + message + Environment.NewLine);
                }
            }
            catch (Exception)
            {
            }
        }
    }
}

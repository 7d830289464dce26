/*
 * Appends timestamped lines to one per-user log file, rolling it over to a single backup once it
 * grows past one megabyte. The one instance, built on the first GetInstance call, takes its folder
 * from the admin configuration and stores the default application-data folder there when none is
 * set. Setting the file name and each write take the writer side of a static ReaderWriterLock, so
 * threads of this process take turns. When writing fails, a short entry goes to the Windows event
 * log instead, and errors from that are dropped.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Diagnostics;
using Microsoft.Win32;
using System.Security.Permissions;
using System.Security;
using System.Security.AccessControl;
using Galtarix.VRS.Administration.Console.Tools.Properties;
using System.Windows.Forms;
using System.Diagnostics.Contracts;


namespace Galtarix.VRS.Administration.Console.Tools
{
    public class LogManager
    {
        #region Constants

        /// <summary>
        /// Relative to the user's roaming application-data folder, unless the admin configuration
        /// names another folder.
        /// </summary>
        private const string LOG_DIR = "Galtarix\\VRS";
        private const string cm_strLogFileName = "kofaxvrs.log";
        private const string cm_strPrevLogFileName = "kofaxvrs.oldlog";

        #endregion

        #region Private Fields

        /// <summary>
        /// Only the writer side is used, as a plain exclusive lock; it is static and in-process, so
        /// it orders threads of this process only.
        /// </summary>
        private static ReaderWriterLock m_oReaderWriterLock = new ReaderWriterLock();
        /// <summary>
        /// Rollover triggers when the file exceeds 1,048,576 bytes; the size is checked before each
        /// write, so the file can end one entry past that size.
        /// </summary>
        private int m_cnLogFileLen = 1024 * 1024; // 1M bytes

        #endregion

        #region Static Methods

        private static LogManager m_logManager;

        /// <summary>
        /// Lazy creation; the first call runs the constructor, which reads and possibly saves the
        /// admin configuration.
        /// </summary>
        public static LogManager GetInstance()
        {
            if (m_logManager == null)
            {
                m_logManager = new LogManager();
            }
            return m_logManager;
        }

        #endregion

        #region Sate Management

        private string m_strLogFilePath;
        public string LogFilePath
        {
            get
            {
                return m_strLogFilePath;
            }
            set
            {
                m_strLogFilePath = value;
            }
        }

        private string m_strLogFullFileName;
        public string LogFullFileName
        {
            get
            {
                return m_strLogFullFileName;
            }
            set
            {
                m_strLogFullFileName = value;
            }
        }


        #endregion State Management

        #region Construction
        private LogManager()
        {
            string logPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), LOG_DIR);
            using (AdminConfigUtility configUtility = new AdminConfigUtility())
            {
                AdminConfig newConfig = configUtility.Load();
                if (!string.IsNullOrEmpty(newConfig.LogFilePath))
                {
                    logPath = newConfig.LogFilePath;
                }
                else
                {
                    // The default is written back so that the configuration then records where the
                    // log lives.
                    newConfig.LogFilePath = logPath;
                    configUtility.Save(newConfig);
                }
                Initialize(logPath);
            }

        }

        private void Initialize(string strLogFilePath)
        {
            try
            {
                string sLogFullFileName = Path.Combine(strLogFilePath, cm_strLogFileName);
                LogFilePath = strLogFilePath;

                // Initialize is only called by the constructor, where LogFullFileName is still
                // null, so the names always differ here.
                if (sLogFullFileName != this.LogFullFileName)
                {
                    try
                    {
                        // Waits up to 60 seconds; a timeout throws, and the catch below then
                        // leaves the file name unchanged.
                        m_oReaderWriterLock.AcquireWriterLock(60000);
                        try
                        {
                            LogFullFileName = sLogFullFileName;
                        }
                        finally
                        {
                            m_oReaderWriterLock.ReleaseWriterLock();
                        }
                    }
                    catch (Exception ex2)
                    {
                        // write event log
                        try
                        {
                            using (EventLog eventLog = new EventLog())
                            {
                                // The failure reason is carried only in the source name; the entry
                                // text is a fixed string.
                                eventLog.Source = Resources.ApplicationName + @": " + ex2.Message;
                                eventLog.WriteEntry("Writing to event log.", EventLogEntryType.Information);
                            }
                        }
                        catch
                        {
                            // pass
                        }

                    }
                }
            }
            catch (Exception e)
            {
                // Failures outside the lock, such as a null or invalid folder path in
                // Path.Combine, are shown to the user as a dialog instead of being thrown.
                Utilities.ShowError(string.Format(Resources.LogManager_InitializationException, e.Message), Resources.ApplicationName);
            }
        }

        #endregion Construction

        #region Public Methods

        /// <summary>
        /// Logs the exception object passed in as well as the stack trace 
        /// that caused the exception to be thrown. Thread information
        /// is also included. 
        /// </summary>
        /// <param name="oSource">The source where the log message was generated.</param>
        /// <param name="exception">The exception object to be logged.</param>
        public void Log(Object oSource, Exception exception)
        {
            // if user passes an empty object then return
            if (exception == null)
            {
                return;
            }
            // Exception.ToString carries the type, message, inner exceptions and stack trace; such
            // entries are always logged at Fatal.
            Log(oSource, exception.ToString(), LogLevel.Fatal, true);
        }

        // Log messages
        /// <summary>
        /// Logs the message passed in.
        /// </summary>
        /// <param name="strLogMessage"></param>
        public void Log(Object oSource, string strLogMessage, LogLevel eLogLevel)
        {
            Log(oSource, strLogMessage, eLogLevel, true);
        }

        /// <summary>
        /// Logs the message passed in.
        /// </summary>
        /// <param name="msg"></param>
        public void Log(Object oSource, string msg)
        {
            Log(oSource, msg, LogLevel.Information, true);
        }

        /// <summary>
        /// Logs the string passed in.
        /// </summary>
        /// <param name="msg"></param>
        public void Log(string msg)
        {
            Log(null, msg, LogLevel.Information, true);
        }

        /// <summary>
        /// Logs the message passed in any information specified.
        /// </summary>
        /// <param name="oSource">The source where the log message was generated.</param>
        /// <param name="strLogMessage">The message string to be logged. This parameter can be null.</param>
        public void Log(Object oSource, string strLogMessage, LogLevel eLogLevel, bool bWithThreadInfo)
        {
            // Level None writes nothing, not even to the event log.
            if (eLogLevel == LogLevel.None)
            {
                // No need to do anything 
                return;
            }

            String strSource = typeof(LogManager).FullName;
            if (oSource != null)
            {
                // A string source is used as given; any other object is named by its runtime type,
                // and a null source by LogManager's own type name.
                strSource = oSource is System.String
                    ? (string)oSource
                    : oSource.GetType().ToString();
            }

            try
            {
                try
                {
                    // Waits up to 30 seconds; on timeout the exception goes to the event-log catch
                    // and nothing is written to the file.
                    m_oReaderWriterLock.AcquireWriterLock(30000);

                    string prevLogFullFileName = Path.Combine(this.LogFilePath, cm_strPrevLogFileName);

                    if (File.Exists(this.LogFullFileName))
                    {
                        FileInfo fi = new FileInfo(this.LogFullFileName);
                        // Rollover: any old backup is deleted, the current file copied over it,
                        // its attributes reset to Normal so a read-only flag cannot block the
                        // delete, and the file deleted; the append below then starts a fresh file.
                        // Only one previous generation is kept.
                        if (fi.Length > m_cnLogFileLen)
                        {
                            if (File.Exists(prevLogFullFileName))
                            {
                                File.Delete(prevLogFullFileName);
                            }
                            fi.CopyTo(prevLogFullFileName, true);

                            // Set the read only attribute for log file to false
                            File.SetAttributes(this.LogFullFileName, FileAttributes.Normal);

                            File.Delete(this.LogFullFileName);
                        }
                    }

                    // FileMode.Append creates the file if it is missing and positions at its end.
                    using (StreamWriter LogStreamWriter = new StreamWriter(File.Open(this.LogFullFileName, FileMode.Append, FileAccess.Write)))
                    {
                        String strThreadInfo = bWithThreadInfo
                                                   ? string.Format("[Source: {0}, ThreadID: {1}]\n", strSource, Thread.CurrentThread.ManagedThreadId)
                                                   : String.Empty;

                        // The thread info ends in a newline, so with it each entry spans two
                        // lines, "timestamp Level: [Source: X, ThreadID: N]" and then the message;
                        // without it the message follows the level on the same line. The timestamp
                        // is local time, month-day-year, 24-hour clock with milliseconds.
                        string strLogLine = string.Format("{0} {1}: {2}{3}", DateTime.Now.ToString("MM-dd-yyyy HH:mm:ss.fff"),
                                                                                         eLogLevel, strThreadInfo, strLogMessage);

                        LogStreamWriter.WriteLine(strLogLine);
                    }

                }
                catch (Exception ex2)
                {
                    // write event log
                    try
                    {
                        using (EventLog eventLog = new EventLog())
                        {
                            eventLog.Source = Resources.ApplicationName + @": " + ex2.Message;
                            // The event entry type follows the log level: Error and Fatal as
                            // errors, Warning as a warning, everything else as information; the
                            // logged message itself is not copied there.
                            switch (eLogLevel)
                            {
                                case LogLevel.Error:
                                case LogLevel.Fatal:
                                    eventLog.WriteEntry(Resources.LogInfo_WritingToEventLog, EventLogEntryType.Error);
                                    break;

                                case LogLevel.Warning:
                                    eventLog.WriteEntry(Resources.LogInfo_WritingToEventLog, EventLogEntryType.Warning);
                                    break;

                                default:
                                    eventLog.WriteEntry(Resources.LogInfo_WritingToEventLog, EventLogEntryType.Information);
                                    break;
                            }
                        }
                    }
                    catch
                    {
                        // pass
                    }
                }
            }
            finally
            {
                // The lock is released only if held, since a timed-out acquire leaves it unheld
                // and releasing an unheld writer lock throws.
                if (m_oReaderWriterLock.IsWriterLockHeld)
                {
                    m_oReaderWriterLock.ReleaseWriterLock();
                }
            }
        }

        public void Trace(Object oSource, string strTraceMessage, bool bTraceCallStack)
        {
            string strSource = string.Empty;
            if (oSource != null)
            {
                strSource = oSource.GetType().ToString();
            }

            if (bTraceCallStack)
            {
                StackTrace st = new StackTrace(1);
            }
        }
        #endregion
    }
}

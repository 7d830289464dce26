using System;
using System.Runtime.InteropServices;

namespace Galtarix.RENLETEC.Log
{
    /// <summary>
    /// Wrapper interface to simplify the usage of COM.
    ///
    /// This interface is a wrapper for the Windows Event Log for the capture application.
    /// </summary>
    [Guid("EFF64304-84F0-4824-8643-6B989BD38C08")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [ComVisible(true)]
    public interface ICaptureLog
    {
        /// <summary>
        /// This method sets the application name and version in the Windows Event Log.
        /// </summary>
        /// <param name="strAppName">Application name.</param>
        /// <param name="strVersion">The version number of the application.</param>
        /// <returns>This method doesn't return any value.</returns>
        void SetAppInfo(String strAppName, String strVersion);

        /// <summary>
        /// This method is used to log an error or warning message to Ascent Log Device.
        /// </summary>
        /// <remarks>
        ///   <para>
        ///     The information logged is also printed to the Message Console/Ascent Log Viewer
        ///     if the application is running.
        ///   </para>
        ///   <para>
        ///     The log files are created in the directory specified by the LOG_DIR
        ///     setting in the Ascent Database registry location.
        ///   </para>
        /// </remarks>
        /// <param name="strSource">The filename that generated the message log.</param>
        /// <param name="nLine">The line in the source file that generated the message log.</param>
        /// <param name="nPkg">The error subsystem.</param>
        /// <param name="nErr1">The primary error code.</param>
        /// <param name="nErr2">The secondary error code.</param>
        /// <param name="nErr3">The tertiary error code.</param>
        /// <param name="strMsg1">The primary string parameter.</param>
        /// <param name="strMsg2">The secondary string parameter.</param>
        /// <param name="strMsg3">The tertiary string parameter.</param>
        /// <returns>This method doesn't return any value.</returns>
        void LogError(String strSource, int nLine, int nPkg, int nErr1, int nErr2, int nErr3,
            String strMsg1, String strMsg2, String strMsg3);

        /// <summary>
        /// Determines whether [is user interactive].
        /// </summary>
        /// <returns>
        /// 	<c>true</c> if [is user interactive]; otherwise, <c>false</c>.
        /// </returns>
        bool IsUserInteractive();
    }

    /// <summary>
    /// IServerLog interface wraps the functionality of the Event Log to
    /// simplify using the logging interface from C#. This interface
    /// provides access to the logging functionality from the server assemblies.
    /// </summary>
    [CLSCompliant(true)]
    public interface IServerLog
    {
        /// <summary>
        /// This method logs the specified log string to the default log device at default
        /// verbosity level.
        /// </summary>
        /// <param name="strLogMessage">The message to log.</param>
        void LogString(String strLogMessage);

        /// <summary>
        /// This method logs the specified log string to the default log device.
        /// </summary>
        /// <param name="strLogMessage">The message to log.</param>
        /// <param name="eVerbosityLevel">The verbosity level of the message.</param>
        void LogString(String strLogMessage, VerbosityENUM eVerbosityLevel);

        /// <summary>
        /// This method logs the exceptions to the default log device.
        /// </summary>
        /// <param name="oExc">The exception which needs to be logged.</param>
        void LogException(Exception oExc);
    }

    /// <summary>
    /// ITextLog interface wraps the functionality of the text log file
    /// to simplify using the logging interface from C#.
    /// </summary>
    [CLSCompliant(true)]
    public interface ITextLog
    {
        /// <summary>
        /// This method retrieves a range of lines from the log file
        /// as a string array.
        /// </summary>
        /// <param name="nStart">The starting line to retrieve.</param>
        /// <param name="nEnd">The last line to retrieve.</param>
        /// <returns>Returns log lines as a String array</returns>
        String[]GetLogLines(int nStart, int nEnd);

        /// <summary>
        /// This method logs the specified log string to the text log file.
        /// </summary>
        /// <remarks>
        ///   <para>
        ///     The information logged is also printed to the Message Console/Ascent Log Viewer
        ///     if the application is running.
        ///   </para>
        ///   <para>
        ///     The log files are created in the directory specified by the LOG_DIR
        ///     setting in the Ascent Database registry location.
        ///   </para>
        /// </remarks>
        /// <param name="strMessage">The message to log.</param>
        void UpdateLog(String strMessage);

        /// <summary>
        /// This method logs an exception to the text log file.
        /// </summary>
        /// <remarks>
        ///   <para>
        ///     The information logged is also printed to the Message Console/Ascent Log Viewer
        ///     if the application is running.
        ///   </para>
        ///   <para>
        ///     The log files are created in the directory specified by the LOG_DIR
        ///     setting in the Ascent Database registry location.
        ///   </para>
        /// </remarks>
        /// <param name="oExc">The exception to log.</param>
        void UpdateLog(Exception oExc);
    }

    /// <summary>
    /// Severity/Verbosity levels
    /// </summary>
    [CLSCompliant(true)]
    public enum VerbosityENUM : int
    {
        /// <summary>
        /// Required - implies errors/warnings.
        /// </summary>
        Required = 0x00000001,

        /// <summary>
        /// Retries - implies progress/retry messages
        /// </summary>
        Retries = 0x00000002,

        /// <summary>
        /// Timeout - implies timeout messages
        /// </summary>
        Timeout = 0x0000004
    }
}

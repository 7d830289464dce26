using System;
using System.Diagnostics;

namespace VRSInstallUtil
{
    /// <summary>
    /// Launches a command line.
    /// </summary>
    class CommandLauncher : IDisposable
    {
        private Process m_oProcess = null;
        private ProcessStartInfo m_oStartInfo = null;
        string m_strExecutable;
        string m_strWorkingDir;
        string m_strArguments;
        ProcessWindowStyle m_eWindowStyle = ProcessWindowStyle.Normal;
        //Timeout period in milliseconds of running executable. Wait for process to exit.
        int m_nTimeout = 30000;
        //Has this object been disposed.
        bool m_bDisposed = false;   

        /// <summary>
        /// Constructor, accepts parameters for process to launch and arguments with maximum wait time before terminating process.
        /// Process is launched with Normal window style with a 30 second timeout.
        /// </summary>
        /// <param name="strExecutable">Executable to launch.</param>
        /// <param name="strWorkingDir">Working directory for command launch.</param>
        /// <param name="strArguments">Command line arguments for executable.</param>
        public CommandLauncher(string strExecutable, string strWorkingDir, string strArguments) :
            this(strExecutable, strWorkingDir, strArguments, ProcessWindowStyle.Normal, 30000)
        {
        }

        /// <summary>
        /// Constructor, accepts parameters for process to launch and arguments with maximum wait time before terminating process.
        /// </summary>
        /// <param name="strExecutable">Executable to launch.</param>
        /// <param name="strWorkingDir">Working directory for command launch.</param>
        /// <param name="strArguments">Command line arguments for executable.</param>
        /// <param name="eWindowStyle">Window style setting for launching process.</param>
        /// <param name="nTimeout">Maximum time in milliseconds to wait for the process to exit.</param>
        public CommandLauncher(string strExecutable, string strWorkingDir, string strArguments, ProcessWindowStyle eWindowStyle, int nTimeout)
        {
            m_strExecutable = strExecutable;
            m_strWorkingDir = strWorkingDir;
            m_strArguments = strArguments;
            m_eWindowStyle = eWindowStyle;
            m_nTimeout = nTimeout;
        }

        /// <summary>
        /// Launches command line process with parameters specified with a maximum wait time of nTimeout or until process completes, whichever occurs first.
        /// </summary>
        /// <param name="strError">Returns error description, if any.</param>
        /// <param name="bProcessExited">Returns true if process has exited successfully.</param>
        /// <returns>Exit code of the process, or -1 if it did not exit or could not be started.</returns>
        public int LaunchCommand(ref string strError, ref bool bProcessExited)
        {
            int nExitCode = -1;

            // Each call builds fresh start info from the stored fields, so changing them between
            // calls affects only later launches.
            m_oStartInfo = new ProcessStartInfo(m_strExecutable);
            m_oStartInfo.WindowStyle = m_eWindowStyle;
            m_oStartInfo.WorkingDirectory = m_strWorkingDir;
            m_oStartInfo.Arguments = m_strArguments;

            try
            {
                // A start failure such as a missing executable throws here and is caught below,
                // leaving the exit code at -1 and bProcessExited unchanged.
                m_oProcess = Process.Start(m_oStartInfo);

                m_oProcess.Refresh();
                // On timeout the process is left running and is not killed; only the wait ends,
                // and the caller sees false with an exit code of -1.
                bProcessExited = m_oProcess.WaitForExit(m_nTimeout);
                if (bProcessExited == true)
                {
                    // ExitCode is read only after a confirmed exit, because reading it from a
                    // running process throws.
                    nExitCode = m_oProcess.ExitCode;
                }
            }
            catch (Exception oException)
            {
                // The message and stack trace are joined with CRLF so the text can be shown as a
                // multi-line block in a Windows dialog or log.
                strError = string.Format("{0}\r\n{1}", oException.Message, oException.StackTrace);
            }

            return nExitCode;
        }

        /// <summary>
        /// Releases resources, calls Dispose(bool).
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #region Protected Methods
        
        /// <summary>
        /// Provides a Dispose method to cleanup this object.
        /// </summary>
        /// <param name="bDisposing">If true, explicitly dispose of managed objects.
        /// If false, allow only unmanaged objects to free themselves.
        /// </param>
        protected void Dispose(bool bDisposing)
        {
            // The flag makes repeated Dispose calls harmless; Close runs at most once.
            if (!m_bDisposed)
            {
                // Close releases the process handle but does not end the external process.
                if (m_oProcess != null)
                    m_oProcess.Close();
                m_oProcess = null;

                m_bDisposed = true;
            }
        }

        #endregion
    }
}

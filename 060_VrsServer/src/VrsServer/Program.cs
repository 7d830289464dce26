/*
 * Starts the server process: it parses the command line, opens a per-process error log, then
 * builds a Server and runs its message loop until that loop ends. The command line is expected to
 * hold the parent process id, then any options beginning with '/', then the URL of the remote
 * request queue. Exceptions reported through Application.ThreadException and the AppDomain
 * UnhandledException event both reach HandleException, which shows them, writes them to the log
 * and closes it. Main returns 1 after an error and 0 after a normal run.
 */
using System;
using System.Diagnostics;
using System.Windows.Forms;
using System.Threading;
using System.IO;
using Galtarix.Eclipse.Toolkit.Storage;

namespace VrsServer
{
	internal static class Program
	{
		private static StreamWriter m_errorLogStream;

		[STAThread]
		static int Main(string[] args)
		{
			// needed for localization of bultin dialogs, e.g. MessageBox.Show( "OK", "Cancel"). 
            // MUST be called before any child thread is created
            Thread.CurrentThread.CurrentUICulture = Thread.CurrentThread.CurrentCulture;

			AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(UnhandledExceptionHandler);

			Application.ThreadException += new ThreadExceptionEventHandler(ThreadExceptionHandler);
			try
			{
				Application.SetCompatibleTextRenderingDefault(false);
				bool	showMainForm = false;
				string callerId = string.Empty;
				string logPath = string.Empty;
				string logFilepath = string.Empty;
				// A missing or non-numeric first argument throws here, and the catch below turns
				// that into a message box and exit code 1.
				int parentPid = int.Parse(args[0]);

				int argi;
                // Options are read until the first argument without a leading '/', and argi is
                // left pointing at it as the queue URL; if every argument is an option, argi ends
                // equal to args.Length.
                for (argi = 1; argi < args.Length; ++argi)
                {
                    string arg = args[argi];
                    if (!arg.StartsWith("/"))
                        break;		// start of optional arguments
                    else if (arg == "/show")
                        showMainForm = true;
                    else if (arg.StartsWith("/id"))
                    {
                        // Everything after the prefix is the id, so "/idScan7" gives "Scan7"; a
                        // bare "/id" gives an empty id and Server falls back to its default.
                        callerId = arg.Substring(3);
                    }
                    else if (arg.StartsWith("/log"))
                    {
                        logPath = arg.Substring(4);
						// For "/logC:\Logs" in process 1234 this gives C:\Logs\VrsServer1234.log;
						// the process id keeps the logs of concurrent servers apart.
						logFilepath = logPath + "\\VrsServer" + Process.GetCurrentProcess().Id.ToString() + ".log";
                    }
                    else
                    {
                        MessageBox.Show(String.Format(Resources.UnknownOptionError, arg),
                            Resources.VrsServerErrorCaption);
                        return 1;
                    }
                }

				// No usable /log option: fall back to a VrsServer folder under the common
				// application data path, with the same per-process file name.
				if (string.IsNullOrEmpty(logPath))
				{
                    logPath = Application.CommonAppDataPath + "\\VrsServer";
                    logFilepath = logPath + "\\VrsServer" + Process.GetCurrentProcess().Id.ToString() + ".log";
				}
				if (!Directory.Exists(logPath))
				{
					Directory.CreateDirectory(logPath);
				}
				// An existing log with the same process id is appended to rather than overwritten.
				if (File.Exists(logFilepath))
				{
					m_errorLogStream = File.AppendText(logFilepath);
				}
				else
				{
					m_errorLogStream = File.CreateText(logFilepath);
				}

                // True when the option loop consumed every argument, leaving no URL; the log has
                // already been opened, so it is still closed by the finally block.
                if (args.Length < argi + 1)
                {
                    MessageBox.Show(Resources.MissingVrsQueueRemoteException,
                        Resources.VrsServerErrorCaption);
                    return 1;
                }
                string vrsQueueRemoteURL = args[argi];

				Server server = new Server(parentPid, vrsQueueRemoteURL, showMainForm,
					m_errorLogStream, callerId);
				server.Run();
				return 0;
			}
			catch (Exception e)	// for debugging
			{
				HandleException(e);
				return 1;
			}
			finally
			{
				// Runs after Run returns as well as after an error; CloseLog does nothing if
				// HandleException has already closed the stream.
				CloseLog();
			}
		}

		private static void CloseLog()
		{
			if (m_errorLogStream != null)
			{
				m_errorLogStream.Close();
				m_errorLogStream = null;
			}
		}

		private static void UnhandledExceptionHandler(object sender, UnhandledExceptionEventArgs e)
		{
			HandleException((Exception) e.ExceptionObject);
		}

		private static void ThreadExceptionHandler(object sender, ThreadExceptionEventArgs e)
		{
			HandleException(e.Exception);
		}


		/// <summary>
		/// Shows the type, message and stack trace, and the same text goes to the log before the
		/// log is closed.
		/// </summary>
		private static void HandleException(Exception exc)
		{
			string msg = string.Format(Resources.VrsServerUnhandledException,
				exc.GetType().Name, exc.Message) + "\n\n" + exc.StackTrace;
			MessageBox.Show(msg, Resources.VrsServerErrorCaption);
			if (m_errorLogStream != null)
			{
				m_errorLogStream.Write(msg);
			}
			CloseLog();
		}
	}
}

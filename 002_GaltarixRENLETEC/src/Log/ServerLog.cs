/*
 * KdbLog traces method entry and exit. The constructor names the caller from the stack, writes a
 * "-->" line and raises a depth counter shared by all instances, and Dispose lowers the counter
 * and writes "<--" with any value set through Return. Settings come from the [KDB] section of
 * win.ini and are read again only when that file's write time changes. Each line is stamped,
 * indented by depth, written under a named mutex that other processes can also open, and appended
 * with an exclusive file open. ServerLog sends messages to a console log and its base text log
 * under one lock, filtered by a verbosity level read from the registry.
 */
using Microsoft.Win32;
using System;
using System.IO;
using System.Threading;
using System.Runtime.InteropServices;
using System.Text;
using System.Diagnostics;
using Galtarix.RENLETEC.IO;

namespace Galtarix.RENLETEC.Log
{
	public class KdbLog : IDisposable
	{
		protected internal const int cm_nTabWidth = 2;

		public static bool Enabled { get { return sm_bEnable; } set { sm_bEnable = value; } }
		protected internal static bool sm_bEnable = false;

		public static string FileName { get { return sm_strFileName; } set { sm_strFileName = value; } }
		protected internal static string sm_strFileName;

		protected internal static int sm_nFunctionDepth = 0;
		protected internal static DateTime sm_dtWinIniUpdate;
		protected internal static bool sm_bIgnoreConstructor = false;
		protected internal static bool sm_bLogProcessInformation = true;
		protected internal static string sm_strProcessName = "";
		protected internal static int sm_nProcessId = 0;

		protected internal string m_strFunctionName;
		protected internal bool m_bDisposed = false;
		protected internal bool m_bSetReturn;
		protected internal object m_oReturn;

		public KdbLog()
		{
			Init();
			try
			{
				// StackTrace(1) skips the constructor's own frame, and Substring(3) drops the
				// leading "at " of the trimmed first entry; the kept text can hold several frames
				// separated by "\r\n", which the IgnoreConstructor step relies on.
				string strFunction = new StackTrace(1).ToString().Trim();
				string[] strFunctions = strFunction.Split(new char[] { '\t' });
				if (strFunctions.Length > 0)
				{
					m_strFunctionName = strFunctions[0].Trim().Substring(3);
				}
			}
			catch (Exception e)
			{
				Log(e);
			}
			if (m_strFunctionName == null || m_strFunctionName.Length == 0)
				m_strFunctionName = new StackFrame(1, true).ToString();
			if (sm_bEnable)
			{
				// When the first frame is a constructor, that frame is removed so the name starts
				// at the next frame.
				if (sm_bIgnoreConstructor)
				{
					int iNewLine = m_strFunctionName.IndexOf("\r\n");
					if (iNewLine > 0)
						if (m_strFunctionName.Substring(0, iNewLine).Contains(".ctor"))
							m_strFunctionName = m_strFunctionName.Substring(iNewLine + 2);
				}
				TraceLine("--> " + m_strFunctionName);
				// The depth is static and changed with Interlocked because every instance on every
				// thread shares it.
				Interlocked.Increment(ref sm_nFunctionDepth);
			}
		}


		#region IDisposable Members

		public void Dispose()
		{
			if (sm_bEnable)
			{
				Interlocked.Decrement(ref sm_nFunctionDepth);
				TraceLine("<-- " + m_strFunctionName + 
					(m_bSetReturn ? " return: " + (m_oReturn == null ? "null" : m_oReturn.ToString()) : ""));
				m_bDisposed = true;
			}
		}

		public object Return
		{
			set
			{
				m_oReturn = value;
				m_bSetReturn = true;
			}
		}

		public void Log(Exception oException)
		{
			if (sm_bEnable)
			{
				Log("EXCEPTION! " + oException.GetType().FullName);
				Log(oException.Message);
				Log(oException.StackTrace);
			}
		}

		public void Log(string strMsg)
		{
			if (sm_bEnable)
			{
				// A Log call after Dispose writes a new "-->" line and raises the depth again, so
				// a second Dispose keeps entries and exits balanced.
				if (m_bDisposed)
				{
					TraceLine("--> " + m_strFunctionName);
					Interlocked.Increment(ref sm_nFunctionDepth);
					m_bDisposed = false;
					m_oReturn = null;
				}
				TraceLine(strMsg);
			}
		}

		public void LogVariable(string strName, object oVariable)
		{
			if (sm_bEnable)
				Log(new StringBuilder().AppendFormat("{0} = {1}", strName,
					(oVariable == null) ? "NULL" : oVariable.ToString()).ToString());
		}

		public void Assert(bool bCondition, String strMessage)
		{
			if (sm_bEnable)
				Log(new StringBuilder().AppendFormat("{0} {1}", strMessage, bCondition ? "Passed" : "FAILED").ToString());
		}

		#endregion


		/// <summary>
		/// Send the message to the log and the trace framework.
		/// </summary>
		/// <param name="strMsg">The message.
		/// </param>
		protected internal void TraceLine(string strMsg)
		{
			// Depth 3 gives an indent of 6; depth 15 would give 30, which is capped at 20.
			int nIndent = sm_nFunctionDepth * cm_nTabWidth;
			if (nIndent > 20)
			{
				nIndent = 20; // We don't want to indent too far now, do we?!
			}
			StringBuilder oSb = new StringBuilder();
			oSb.Append(DateTime.Now.ToShortDateString());
			oSb.Append(" ");
			oSb.Append(DateTime.Now.ToLongTimeString());
			oSb.Append(": (");
			if (sm_bLogProcessInformation)
			{
				oSb.Append(Environment.MachineName + ", ");
				oSb.Append(sm_strProcessName + ", " + sm_nProcessId + ", ");
			}
			oSb.Append(Thread.CurrentThread.GetHashCode());
			oSb.Append(")");
			// This builds a format such as "{0,6}" that pads one space out to the indent width; at
			// depth 0 the width is 0 and a single space remains.
			oSb.AppendFormat("{0," + nIndent + "}", " ");
			oSb.Append(strMsg);

			Mutex oMutex = null;
			bool bOwned = false;
			int nAttempts = 0;
			try
			{
				while (!bOwned)
				{
					if (oMutex == null)
						oMutex = new Mutex(true, "KDBLogMutexObject", out bOwned);
					if (!bOwned)
						bOwned = oMutex.WaitOne(new TimeSpan(0, 0, 0, 0, 500), false);
					if (bOwned)
						break;
					// The loop gives up after five waits, about 2.5 seconds, and the line is still
					// written without the mutex.
					if (nAttempts++ > 3)
						break;
				}
				WriteFile(oSb.ToString());
			}
			catch (Exception)
			{
			}
			finally
			{
				try
				{
					// If the mutex was never owned or never created, this call throws, and the
					// exception is ignored.
					oMutex.ReleaseMutex();
				}
				catch (Exception)
				{
				}
			}
		}

		private void WriteFile(string strLine)
		{
			FileStream oStream = null;
			TextWriter oWriter = null;
			try
			{
				int nRetries = 0;
				while (oStream == null)
				{
					try
					{
						// FileShare.None keeps other writers out while the line is appended; an
						// IOException is retried every 50 ms, and after seven failed opens the
						// line is dropped without any message.
						oStream = new FileStream(sm_strFileName, FileMode.Append, FileAccess.Write, FileShare.None);
					}
					catch (IOException)
					{
						if (nRetries++ > 5)
							return;
						Thread.Sleep(new TimeSpan(0, 0, 0, 0, 50));
					}
				}
				oWriter = new StreamWriter(oStream);
				oWriter.WriteLine(strLine);
			}
			catch (Exception e)
			{
				// Other failures, such as an unset FileName, are reported on the console.
				Console.WriteLine("Exception writing to KDB: {0}", e.Message);
				Console.WriteLine(e.GetType().FullName);
				Console.WriteLine(e.StackTrace);
			}
			finally
			{
				if (oWriter != null)
				{
					oWriter.Flush();
					oWriter.Close();
				}
				if (oStream != null)
					oStream.Close();
			}
		}

		protected internal void Init()
		{
			try
			{
				string strWinIni = WinIniPath;
				// The first call compares against the default DateTime, so the settings are read
				// at least once.
				if (sm_dtWinIniUpdate == File.GetLastWriteTime(strWinIni))
					return;
				sm_bEnable = string.Compare(GetWinINISetting("FILE"), "ON", StringComparison.OrdinalIgnoreCase) == 0;
				sm_strFileName = GetWinINISetting("FILENAME");
				sm_bIgnoreConstructor = string.Compare(GetWinINISetting("IgnoreConstructor"), "ON", StringComparison.OrdinalIgnoreCase) == 0;
				string strLogProcessInfo = GetWinINISetting("LogProcessInfo");
				// LogProcessInfo counts as on when it is missing or empty.
				sm_bLogProcessInformation = string.IsNullOrEmpty(strLogProcessInfo) ||
					string.Compare(strLogProcessInfo, "ON", StringComparison.OrdinalIgnoreCase) == 0;
				if (sm_bLogProcessInformation && string.IsNullOrEmpty(sm_strProcessName))
				{
					// The process name and id are read on a thread-pool thread while this thread
					// waits for the event.
					EventWaitHandle oWaitHandle = new EventWaitHandle(false, EventResetMode.ManualReset);
					ThreadPool.QueueUserWorkItem(new WaitCallback(oState =>
					{
						Process oProcess = Process.GetCurrentProcess();
						sm_strProcessName = oProcess.ProcessName;
						sm_nProcessId = oProcess.Id;
						oWaitHandle.Set();
					}));
					oWaitHandle.WaitOne();
				}
				// The timestamp is stored only after every setting has been read, so an exception
				// leaves the old stamp and the next constructor tries again.
				sm_dtWinIniUpdate = File.GetLastWriteTime(strWinIni);
			}
			catch
			{
			}
		}

		private static string WinIniPath
		{
			get { return Environment.SystemDirectory + "\\..\\win.ini"; }
		}

		private static string GetWinINISetting(string strKey)
		{
			// Reads win.ini's [KDB] section from the file itself, so it works where there is no
			// kernel32 profile API (Mono).
			return new INIFile(WinIniPath).GetSetting("KDB", strKey);
		}
	}

	[CLSCompliant(true)]
	public class ServerLog : CTextLog, IServerLog
	{
		/// <summary>
		/// Until a verbosity property is set, only the default Required level is used.
		/// </summary>
		private VerbosityENUM m_eVerbosityLevel = VerbosityENUM.Required;
		private string m_strVerbosityPropertyName = "";
		private string m_strVerbosityRegPath = "RENLETEC\\Log";
		private object m_oLogLock = new object();

		public ServerLog(string strServerLogPrefix)
			: base(strServerLogPrefix)
		{
		}

		public ServerLog(string strServerLogPath, string strLocalLogPath, string strPrefix)
			: base(strServerLogPath, strLocalLogPath, strPrefix)
		{
		}

		public virtual void LogString(string strLogMessage)
		{
			lock (m_oLogLock)
			{
				ConsoleLog.s_oLog.UpdateLog(strLogMessage);
				base.UpdateLog(strLogMessage);
			}
		}

		public virtual void LogString(string strLogMessage, VerbosityENUM eVerbosityLevel)
		{
			// A message passes when any of its flag bits is in the configured level or in
			// Required.
			if ((eVerbosityLevel & (m_eVerbosityLevel | VerbosityENUM.Required)) != 0)
				LogString(strLogMessage);
		}

		public virtual void LogException(Exception oExc)
		{
			lock (m_oLogLock)
			{
				// Exceptions go only to the base log, not to the console log.
				base.UpdateLog(oExc);
			}
		}

		public virtual string VerbosityPropertyName
		{
			get { return m_strVerbosityPropertyName; }
			set
			{
				m_strVerbosityPropertyName = value;
				// Each setter reloads the level at once, so the level tracks the latest name and
				// path pair; the constructors never read the registry.
				InitVerbosity();
			}
		}

		public virtual string VerbosityRegPath
		{
			get { return m_strVerbosityRegPath; }
			set
			{
				m_strVerbosityRegPath = value;
				InitVerbosity();
			}
		}

		protected override string MakeHeader()
		{
			return base.MakeHeader();
		}

		private void InitVerbosity()
		{
			// A missing key leaves the current level unchanged.
			RegistryKey oKey = Registry.LocalMachine.OpenSubKey(m_strVerbosityRegPath);
			if (oKey == null)
				return;
			object oValue = oKey.GetValue(m_strVerbosityPropertyName);
			oKey.Close();
			if (oValue != null)
			{
				string strValue = "";
				try
				{
					strValue = oValue.ToString();
					// The value is parsed as integer text, so "3" is cast to the enum; a value
					// that cannot be parsed is logged along with its exception, and the previous
					// level stays.
					m_eVerbosityLevel = (VerbosityENUM)int.Parse(strValue);
				}
				catch (Exception e)
				{
					LogString("Error reading verbosity property: name: " + m_strVerbosityPropertyName + ", value: " + strValue);
					LogException(e);
				}
			}
		}
	}
}

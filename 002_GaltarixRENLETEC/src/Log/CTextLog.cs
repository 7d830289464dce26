using System;
using System.Diagnostics;
using System.IO;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.RENLETEC.Log
{
	/// <summary>
	/// Text log file &lt;prefix&gt;.txt in the Logs folder of the server path; when that can't be
	/// written, in the Logs folder of the local path. Each line starts with MakeHeader().
	/// </summary>
	public class CTextLog
	{
		private static readonly object sm_oFileLock = new object();
		private readonly string m_strServerLogPath;
		private readonly string m_strLocalLogPath;
		private readonly string m_strPrefix;

		public CTextLog(string strPrefix)
			: this(AscentInfo.ServerPath, AscentInfo.LocalPath, strPrefix)
		{
		}

		public CTextLog(string strServerLogPath, string strLocalLogPath, string strPrefix)
		{
			m_strServerLogPath = strServerLogPath;
			m_strLocalLogPath = strLocalLogPath;
			m_strPrefix = strPrefix;
		}

		public void UpdateLog(string strMessage)
		{
			string strLine = MakeHeader() + strMessage + Environment.NewLine;
			lock (sm_oFileLock)
			{
				try
				{
					Append(m_strServerLogPath, strLine);
				}
				catch (Exception)
				{
					Append(m_strLocalLogPath, strLine);
				}
			}
		}

		public void UpdateLog(Exception oExc)
		{
			UpdateLog(oExc.ToString());
		}

		/// <summary>
		/// Date and time (with milliseconds when ACConfig.xml turns them on), process name and id.
		/// </summary>
		protected virtual string MakeHeader()
		{
			string strTime = DateTime.Now.ToString(AscentInfo.MillisecondsLogging ? "yyyy-MM-dd HH:mm:ss.fff" : "yyyy-MM-dd HH:mm:ss");
			Process oProcess = Process.GetCurrentProcess();
			return strTime + " " + oProcess.ProcessName + "(" + oProcess.Id + "): ";
		}

		private void Append(string strBasePath, string strLine)
		{
			if (string.IsNullOrEmpty(strBasePath))
				throw new DirectoryNotFoundException("No log path.");
			string strFolder = Path.Combine(strBasePath, "Logs");
			Directory.CreateDirectory(strFolder);
			File.AppendAllText(Path.Combine(strFolder, m_strPrefix + ".txt"), strLine);
		}
	}
}

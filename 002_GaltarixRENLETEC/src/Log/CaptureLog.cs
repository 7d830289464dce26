using System;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace Galtarix.RENLETEC.Log
{
	/// <summary>
	/// The ICaptureLog that the programs create: each error becomes one line of the text log
	/// Logs\err.txt below the server path.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	public class CaptureLog : CTextLog, ICaptureLog
	{
		private string m_strAppName = Process.GetCurrentProcess().ProcessName;
		private string m_strVersion = "";

		public CaptureLog() : base("err")
		{
		}

		public void SetAppInfo(string strAppName, string strVersion)
		{
			m_strAppName = strAppName;
			m_strVersion = strVersion;
		}

		/// <summary>
		/// Writes "app version: source(line) [pkg: err1, err2, err3] msg1 msg2 msg3".
		/// </summary>
		public void LogError(string strSource, int nLine, int nPkg, int nErr1, int nErr2, int nErr3,
			string strMsg1, string strMsg2 = "", string strMsg3 = "")
		{
			UpdateLog(string.Format("{0} {1}: {2}({3}) [{4}: {5}, {6}, {7}] {8} {9} {10}",
				m_strAppName, m_strVersion, strSource, nLine, nPkg, nErr1, nErr2, nErr3,
				strMsg1, strMsg2, strMsg3).TrimEnd());
		}

		public bool IsUserInteractive()
		{
			return Environment.UserInteractive;
		}
	}
}

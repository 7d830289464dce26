using System;

namespace Galtarix.RENLETEC.Log
{
	/// <summary>
	/// The process's console log: ServerLog echoes each message to it.
	/// </summary>
	public class ConsoleLog
	{
		public static readonly ConsoleLog s_oLog = new ConsoleLog();

		public void UpdateLog(string strMessage)
		{
			Console.Out.WriteLine(strMessage);
		}
	}
}

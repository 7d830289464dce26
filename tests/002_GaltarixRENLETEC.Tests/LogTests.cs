/*
 * Tests the two loggers. KdbLog is switched by the KDB section of the machine's win.ini. ServerLog
 * writes to a Logs folder under the server path and falls back to the local path. The KdbLog test
 * writes win.ini itself and deletes it afterwards.
 */
using System;
using System.IO;
using Galtarix.RENLETEC.Log;
using Microsoft.Win32;
using Xunit;

namespace Galtarix.RENLETEC.Tests
{
	public class LogTests
	{
		public LogTests()
		{
			Install.Ensure();
		}

		private static void Trace(string strMessage)
		{
			// Each message gets a KdbLog of its own, disposed as soon as the message is written.
			using (KdbLog oLog = new KdbLog())
				oLog.Log(strMessage);
		}

		[Fact]
		public void KdbLogTracesOnlyWhileWinIniTurnsItOn()
		{
			// The path that KdbLog itself computes.
			string strWinIni = Environment.SystemDirectory + "\\..\\win.ini";
			string strTrace = Path.Combine(Install.Root, "kdb.log");
			try
			{
				// The [Other] section's FILE=OFF must not be taken as the KDB switch, which is on
				// here.
				File.WriteAllText(strWinIni, "[Other]\nFILE=OFF\n[KDB]\nFILE=on\nFILENAME=" + strTrace + "\n");
				File.SetLastWriteTime(strWinIni, DateTime.Now.AddMinutes(-2));
				Trace("first");
				string strLog = File.ReadAllText(strTrace);
				// (?s) lets .* run across line breaks between the opening "-->", the message and
				// the closing "<--".
				Assert.Matches("(?s)--> .*\\) +first.*<-- ", strLog);

				File.WriteAllText(strWinIni, "[KDB]\nFILE=OFF\nFILENAME=" + strTrace + "\n");
				File.SetLastWriteTime(strWinIni, DateTime.Now.AddMinutes(-1));
				// win.ini is one file for the machine, so the test projects running beside this one may
				// trace into the same file while it is on: only this process's second entry is looked for.
				string strSecond = "second " + Guid.NewGuid().ToString("N");
				Trace(strSecond);
				Assert.DoesNotContain(strSecond, File.ReadAllText(strTrace));
			}
			finally
			{
				File.Delete(strWinIni);
			}
		}

		[Fact]
		public void ServerLogWritesRequiredAndConfiguredVerbosity()
		{
			// A log named "srv" is expected at Logs\srv.txt under the server path.
			ServerLog oLog = new ServerLog(Install.Server, Install.Local, "srv");
			oLog.LogString("started");
			// With no verbosity registry path set yet, this Retries message is dropped, while the
			// plain message above is written.
			oLog.LogString("retrying", VerbosityENUM.Retries);
			oLog.LogException(new InvalidOperationException("broken"));

			// The level is stored as the string "2". The test expects Retries to pass at this
			// level and Timeout not to.
			using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey("Software\\002Tests\\Log"))
				oKey.SetValue("Verbosity", "2");
			oLog.VerbosityRegPath = "Software\\002Tests\\Log";
			oLog.VerbosityPropertyName = "Verbosity";
			oLog.LogString("retry 2", VerbosityENUM.Retries);
			oLog.LogString("timeout", VerbosityENUM.Timeout);

			string strLog = File.ReadAllText(Path.Combine(Install.Server, "Logs", "srv.txt"));
			Assert.Contains("): started", strLog);
			Assert.DoesNotContain("retrying", strLog);
			Assert.Contains("InvalidOperationException: broken", strLog);
			Assert.Contains("retry 2", strLog);
			Assert.DoesNotContain("timeout", strLog);
		}

		[Fact]
		public void ServerLogFallsBackToTheLocalPath()
		{
			// A file stands where the server folder should be, so no Logs folder can be made under
			// it and the entry goes to the local path.
			string strNoFolder = Path.Combine(Install.Root, "file");
			File.WriteAllText(strNoFolder, "");
			new ServerLog(strNoFolder, Install.Local, "fallback").LogString("local");
			Assert.Contains("local", File.ReadAllText(Path.Combine(Install.Local, "Logs", "fallback.txt")));
		}
	}
}

using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Galtarix.IKdoLib;
using Galtarix.ObroVia.Tests;
using Galtarix.PFCapture;
using Galtarix.RENLETEC.Configuration;

namespace ReportViewer.Tests
{
	/// <summary>
	/// A test installation: the program folder (this test's output, with the Reports folder) as
	/// ExePath, the server folder and stubs/SqlServer of part 049's tests, and a statistics database
	/// with rows made for the reports: 45 module starts (each hour from 1 March 2025 00:30), 8
	/// batches and their passes (each day from 1 March, 06:00), and three starts of module
	/// "Release" today.
	/// </summary>
	static class Install
	{
		public static readonly DateTime March = new DateTime(2025, 3, 1);

		static Install()
		{
			AscentInfo.SetRegistrySetting("ExePath", AppDomain.CurrentDomain.BaseDirectory);
			// A licence server entry on a free local port where nothing listens (the splash screen asks it).
			TcpListener oListener = new TcpListener(IPAddress.Loopback, 0);
			oListener.Start();
			int nPort = ((IPEndPoint)oListener.LocalEndpoint).Port;
			oListener.Stop();
			Directory.CreateDirectory(Path.Combine(TestEnvironment.ServerPath, "Config"));
			File.WriteAllText(Path.Combine(TestEnvironment.ServerPath, "Config", "ACConfig.xml"), string.Format(
				"<ACConfig><Services><Licensing><Service Host=\"127.0.0.1\" WcfPort=\"{0}\" /></Licensing></Services></ACConfig>", nPort));
		}

		public static string ServerPath
		{
			get { return TestEnvironment.ServerPath; }
		}

		/// <summary>A new installed capture database with the statistics; bProfiles: user profiles on, with "operator" (may view) and "guest" (may not).</summary>
		public static void Database(bool bProfiles = false)
		{
			TestEnvironment.WriteSqlServerConfig(TestEnvironment.UniqueName("Stats"));
			using (KdoDatabaseRtc oRtc = new KdoDatabaseRtc())
			{
				oRtc.Create();
				oRtc.Open();
				oRtc.InitDefaultValues();
			}
			using (KdoDatabase oDb = new KdoDatabase())
			{
				oDb.Open();
				string[] astrModules = { "Scan", "Validation", "Export" };
				for (int i = 0; i < 45; i++)
				{
					oDb.ExecuteParameters("INSERT INTO StatsModuleLaunch (ModuleLaunchID, ModuleName, StationID, UserID, StartDateTime, EndDateTime) VALUES (@p0, @p1, @p2, @p3, @p4, @p5)",
						"L" + i, astrModules[i % 3], "ST-" + (i % 2 + 1), i % 4 == 0 ? "alice" : "bob", March.AddHours(i).AddMinutes(30), March.AddHours(i).AddMinutes(50));
				}
				for (int i = 0; i < 3; i++)
				{
					oDb.ExecuteParameters("INSERT INTO StatsModuleLaunch (ModuleLaunchID, ModuleName, StationID, UserID, StartDateTime) VALUES (@p0, 'Release', 'ST-3', 'carol', @p1)", "T" + i, DateTime.Today.AddMinutes(i + 1));
				}
				for (int i = 0; i < 8; i++)
				{
					oDb.ExecuteParameters("INSERT INTO StatsBatch (ExternalBatchID, BatchName, BatchClassName, CreationDateTime) VALUES (@p0, @p1, @p2, @p3)", i + 1, "Batch " + (i + 1), i % 2 == 0 ? "Invoices" : "Orders", March.AddDays(i).AddHours(6));
					oDb.ExecuteParameters("INSERT INTO StatsBatchModule (BatchModuleID, ExternalBatchID, ModuleLaunchID, StartDateTime, PagesScanned) VALUES (@p0, @p1, @p2, @p3, @p4)", "M" + i, i + 1, "L" + i, March.AddDays(i).AddHours(6), i + 3);
				}
				oDb.ExecuteParameters("INSERT INTO StatsAdministrative (AdministrativeID, ActionKey, ActionDateTime, UserID) VALUES ('A1', 2, @p0, 'alice')", March.AddHours(1));
				if (bProfiles)
				{
					oDb.ExecuteParameters("UPDATE KGlobal SET EnableUserProfiles = 1");
					oDb.ExecuteParameters("UPDATE UserProfile SET Pwd = @p0 WHERE ProfilePrimaryKey = 1", Password("admin pw"));
					// The operator: the report viewer module, and the utility right through the group Operators; the guest: the module alone.
					oDb.ExecuteParameters("INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Pwd, IsGroup) VALUES (2, 'operator', 'Operator', @p0, 0)", Password("op pw"));
					oDb.ExecuteParameters("INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Pwd, IsGroup) VALUES (4, 'Operators', 'Operators', '', 1)");
					oDb.ExecuteParameters("INSERT INTO ProfileMember (UserProfilePrimaryKey, GroupProfilePrimaryKey) VALUES (2, 4)");
					oDb.ExecuteParameters("INSERT INTO ProfileRight (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey) VALUES (4, 3, 2)");
					oDb.ExecuteParameters("INSERT INTO ProfileRight (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey) VALUES (2, 1, 7)");
					oDb.ExecuteParameters("INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Pwd, IsGroup) VALUES (3, 'guest', 'Guest', @p0, 0)", Password("guest pw"));
					oDb.ExecuteParameters("INSERT INTO ProfileRight (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey) VALUES (3, 1, 7)");
				}
			}
			ProfileCapture.Logoff();
		}

		private static string Password(string strPassword)
		{
			return string.Join(",", new Galtarix.RENLETEC.AscentEncryption().EncryptStringAscii(strPassword).Select(c => ((int)c).ToString()));
		}

		/// <summary>The number of rows of a statistics table.</summary>
		public static int Count(string strTable)
		{
			using (KdoDatabase oDb = new KdoDatabase())
			{
				oDb.OpenStatsDB();
				return oDb.OpenRecordset("SELECT COUNT(*) FROM " + strTable).FieldValueLong(0);
			}
		}

		/// <summary>The lines the program logged (Logs/err.txt in the server folder) since the mark.</summary>
		public static string ErrorLog
		{
			get
			{
				string strFile = Path.Combine(ServerPath, "Logs", "err.txt");
				return File.Exists(strFile) ? File.ReadAllText(strFile) : string.Empty;
			}
		}
	}
}

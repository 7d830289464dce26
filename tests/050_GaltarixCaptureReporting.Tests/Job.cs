using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Galtarix.IKdoLib;
using Galtarix.ObroVia.Tests;
using Galtarix.RENLETEC.Configuration;

namespace CaptureReporting.Tests
{
	/// <summary>
	/// A capture installation (the server folder and stubs/SqlServer of part 049's tests) and the
	/// statistics it recorded. Parts 050 and 051 read the reporting switch once per process, so each
	/// job runs in an application domain of its own, as each capture module runs in a process of its own.
	/// </summary>
	public class Job : MarshalByRefObject
	{
		internal static T Start<T>(bool bReporting, bool bUserTracking) where T : Job
		{
			TestEnvironment.WriteSqlServerConfig(TestEnvironment.UniqueName("Capture"));
			// Not shadow-copied, so that the native stand-ins beside the assemblies are found.
			AppDomainSetup oSetup = new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(new Uri(typeof(T).Assembly.CodeBase).LocalPath), ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile };
			AppDomain oDomain = AppDomain.CreateDomain("job" + Guid.NewGuid().ToString("N"), null, oSetup);
			T oJob = (T)oDomain.CreateInstanceAndUnwrap(typeof(T).Assembly.FullName, typeof(T).FullName);
			oJob.Install(bReporting, bUserTracking);
			return oJob;
		}

		/// <summary>The configured capture database made with its statistics (the database tab's install), user tracking and the reporting switch.</summary>
		public void Install(bool bReporting, bool bUserTracking)
		{
			new KdoDatabaseRtc().Create();
			using (KdoDatabase oDb = new KdoDatabase())
			{
				oDb.Open();
				oDb.ExecuteParameters("UPDATE KGlobal SET UserTracking = @p0", bUserTracking ? 1 : 0);
			}
			string strConfig = Path.Combine(AscentInfo.ServerPath, "Config");
			Directory.CreateDirectory(strConfig);
			new XElement("ACConfig", new XElement("Reporting", new XAttribute("Enable", bReporting ? "1" : "0"))).Save(Path.Combine(strConfig, "ACConfig.xml"));
		}

		/// <summary>The rows of a query on the statistics database, their columns joined by "|".</summary>
		public string[] Rows(string strSQL)
		{
			using (KdoDatabase oDb = new KdoDatabase())
			{
				oDb.OpenStatsDB();
				KdoRecordset oRows = oDb.OpenRecordset(strSQL);
				int nColumns = strSQL.Substring(0, strSQL.IndexOf(" FROM ", StringComparison.Ordinal)).Count(c => c == ',') + 1;
				var oResult = new System.Collections.Generic.List<string>();
				for (; !oRows.EOF; oRows.MoveNext())
				{
					oResult.Add(string.Join("|", Enumerable.Range(0, nColumns).Select(i => oRows.FieldValueString(i))));
				}
				return oResult.ToArray();
			}
		}
	}
}

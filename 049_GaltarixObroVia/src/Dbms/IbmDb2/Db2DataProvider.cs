using System;
using System.Data;
using System.Reflection;

namespace Galtarix.ObroVia.Dbms.IbmDb2
{
	/// <summary>
	/// Loads the DB2 .NET client (assembly IBM.Data.DB2) and makes its connections and parameters.
	/// The appSettings key IBM.Data.DB2 set to Override accepts any client version.
	/// </summary>
	internal class Db2DataProvider : DataProvider
	{
		private const string cm_strAssemblyName = "IBM.Data.DB2";
		private const string cm_strExpectedVersion = "9.1";

		private static Assembly sm_oAssembly;

		public override Assembly Assembly
		{
			get { return sm_oAssembly ?? (sm_oAssembly = Assembly.Load(cm_strAssemblyName)); }
		}

		public override bool IsSupportedDataProviderVersion
		{
			get { return CheckSupportedDataProviderVersion(cm_strExpectedVersion, AppSettings.IbmDb2); }
		}

		public override IDbConnection CreateConnection()
		{
			return (IDbConnection)Activator.CreateInstance(Assembly.GetType("IBM.Data.DB2.DB2Connection", true));
		}

		public override IDbDataParameter CreateParameter()
		{
			return (IDbDataParameter)Activator.CreateInstance(Assembly.GetType("IBM.Data.DB2.DB2Parameter", true));
		}
	}
}

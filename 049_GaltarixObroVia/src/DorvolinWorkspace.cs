using System.Runtime.InteropServices;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Log;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Entry point of the layer for COM clients: hands out the connection to the system database
	/// of the configured database system and logs errors to the capture log.
	/// </summary>
	[ComVisible(true)]
	[Guid("9D2B6E84-41A7-4F0C-B2D5-7E3A1C8F6B90")]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	[ProgId("ObroVia.DorvolinWorkspace")]
	public class DorvolinWorkspace
	{
		/// <summary>The key the configuration is opened with (see DorvolinConfig.Password).</summary>
		public string Password
		{
			set { }
		}

		/// <summary>While set, the SQL Server system connection locks its database when it opens.</summary>
		public bool Exclusive { get; set; }

		/// <summary>The (not yet open) connection to the main database of the configuration.</summary>
		public IDorvolinConnection GetACSystemConnection()
		{
			DorvolinConfig oConfig = new DorvolinConfig();
			if (oConfig.IsDBMSIbmDb2)
			{
				return new Dbms.IbmDb2.Connection(Db2ConnectionString(oConfig.Db2Server, oConfig.Db2Database, oConfig.Db2UserID, oConfig.Db2Password), oConfig.CommandTimeout);
			}
			IAcSystemWorkspace oWorkspace = CreateSystemWorkspace(oConfig);
			IDorvolinConnection oConnection = oWorkspace.CreateConnection();
			if (oConnection is Dbms.MsSql.Connection)
			{
				((Dbms.MsSql.Connection)oConnection).Exclusive = Exclusive;
			}
			return oConnection;
		}

		/// <summary>The system workspace of the configured database system (SQL Server or Oracle).</summary>
		private static IAcSystemWorkspace CreateSystemWorkspace(IDorvolinConfig oConfig)
		{
			if (oConfig.IsDBMSSqlServer)
			{
				return new Dbms.MsSql.AcSystemWorkspace();
			}
			if (oConfig.IsDBMSOracle)
			{
				return new Dbms.Oracle.AcSystemWorkspace();
			}
			ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS, oConfig.DataArchitecture);
			return null;
		}

		/// <summary>Server=db2host:50000;Database=CAPTURE;UID=capture;PWD=secret</summary>
		internal static string Db2ConnectionString(string strServer, string strDatabase, string strUserID, string strPassword)
		{
			return "Server=" + strServer + ";Database=" + strDatabase + ";UID=" + strUserID + ";PWD=" + strPassword;
		}

		public void LogError(string strSource, int nLine, int nPkg, int nErr1, int nErr2, int nErr3, string strMsg1, string strMsg2, string strMsg3)
		{
			new CaptureLog().LogError(strSource, nLine, nPkg, nErr1, nErr2, nErr3, strMsg1, strMsg2, strMsg3);
		}
	}
}

using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Text;
using Galtarix.ACConfiguration;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Configuration;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// The database configuration, kept as XML in GaltarixCapture.config in the server folder
	/// (AscentInfo.ServerPath): a root element with one element per group (Database, SqlServer,
	/// Oracle, IbmDb2, Stats, StatsSqlServer, StatsOracle, StatsIbmDb2, ReportViewer) and one child
	/// per setting. The file is read again when it changed on disk since it was last read.
	/// Passwords are stored AES-encrypted (Base64) once a custom key is installed, else as they are.
	/// </summary>
	[ComVisible(true)]
	[Guid("5C7E43B1-6A0E-4E38-9B0B-0C3D6E1F2A71")]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	[ProgId("ObroVia.DorvolinConfig")]
	public class DorvolinConfig : IDorvolinConfig
	{
		/// <summary>Name of the configuration file in the server folder.</summary>
		public const string ConfigFileName = "GaltarixCapture.config";
		private const string cm_strRoot = "DorvolinConfig";
		private const string cm_strDatabase = "Database";
		private const string cm_strSqlServer = "SqlServer";
		private const string cm_strOracle = "Oracle";
		private const string cm_strIbmDb2 = "IbmDb2";
		private const string cm_strStats = "Stats";
		private const int cm_nDefaultCommandTimeout = 600;

		/// <summary>Key that the layer's own classes open the configuration with.</summary>
		internal const string ActivationPassword = "<config-key>";
		/// <summary>Password of the system administrator of the product's own (Standard) instance.</summary>
		internal const string MsdePassword = "<msde-password>";

		private string m_strConfigXml;
		private DateTime m_dtmRead;

		public DorvolinConfig() : this(DateTime.MinValue)
		{
		}

		/// <summary>
		/// dtmLastRead is the time the caller last saw the file; a file written after it is read
		/// again before the next value is read or written.
		/// </summary>
		public DorvolinConfig(DateTime dtmLastRead)
		{
			m_dtmRead = dtmLastRead;
		}

		/// <summary>strPassword: see Password.</summary>
		public DorvolinConfig(string strPassword) : this()
		{
		}

		/// <summary>
		/// The key callers open the configuration with. The keys in the callers' code are
		/// placeholders of hidden strings, so it is accepted and not checked.
		/// </summary>
		public string Password
		{
			set { }
		}

		#region Storage

		/// <summary>Full path of the configuration file.</summary>
		private static string ConfigFilePath
		{
			get { return Path.Combine(AscentInfo.ServerPath, ConfigFileName); }
		}

		private string ConfigXml
		{
			get
			{
				if (m_strConfigXml == null || HasChanged())
				{
					m_dtmRead = DateTime.Now;
					m_strConfigXml = File.Exists(ConfigFilePath)
						? File.ReadAllText(ConfigFilePath)
						: "<" + cm_strRoot + "/>";
				}
				return m_strConfigXml;
			}
		}

		protected virtual bool HasChanged()
		{
			return File.Exists(ConfigFilePath) && File.GetLastWriteTime(ConfigFilePath) > m_dtmRead;
		}

		protected virtual string ReadConfigStringValue(string strParent, string strKey, string strDefaultValue)
		{
			DataElement oElement = GetElement(ConfigXml, strParent, strKey);
			return (oElement != null && !oElement.IsNull()) ? oElement.ElementText : strDefaultValue;
		}

		protected virtual int ReadConfigIntValue(string strParent, string strKey, int nDefaultValue)
		{
			DataElement oElement = GetElement(ConfigXml, strParent, strKey);
			return (oElement != null && !oElement.IsNull()) ? int.Parse(oElement.ElementText) : nDefaultValue;
		}

		protected virtual void UpdateConfigValue(string strParent, string strKey, object oValue)
		{
			oValue = ConvertBooleanToOneOrZero(oValue);
			DataElement oConfig = new DataElement();
			oConfig.SetXmlString(ConfigXml);
			DataElement oElement = CreateChildElement(oConfig, strParent, strKey);
			oElement.ElementText = Convert.ToString(oValue);
			m_strConfigXml = oConfig.GetXmlString(true);
			UpdateConfigFile();
		}

		protected virtual void UpdateConfigFile()
		{
			File.WriteAllText(ConfigFilePath, m_strConfigXml);
			m_dtmRead = DateTime.Now;
		}

		/// <summary>
		/// Finds the element strKey of the group strParent (a child of the root) in the XML text; null when either is absent.
		/// </summary>
		protected DataElement GetElement(string strConfigXml, string strParent, string strKey)
		{
			DataElement oConfig = new DataElement();
			oConfig.SetXmlString(strConfigXml);
			DataElement oParent = oConfig.FindSingleChildElementByName(strParent);
			return oParent.IsNull() ? null : oParent.FindSingleChildElementByName(strKey);
		}

		/// <summary>
		/// Returns the element strKey of the group strParent (a child of the root), creating both where they are missing.
		/// </summary>
		protected DataElement CreateChildElement(DataElement oConfig, string strParent, string strKey)
		{
			DataElement oParent = oConfig.FindSingleChildElementByName(strParent);
			oParent = oParent.IsNull() ? oConfig.CreateChildElement(strParent) : oParent;
			DataElement oElement = oParent.FindSingleChildElementByName(strKey);
			return oElement.IsNull() ? oParent.CreateChildElement(strKey) : oElement;
		}

		/// <summary>
		/// Booleans are stored as 1 and 0 so that every reader of the file sees the same text.
		/// </summary>
		protected object ConvertBooleanToOneOrZero(object oValue)
		{
			return (oValue is bool) ? ((bool)oValue ? 1 : 0) : oValue;
		}

		/// <summary>
		/// The cipher of the custom key: ACConfig.xml names the algorithm AES (in any case) and holds the IV
		/// (PasswordEncryptionAlgorithm, PasswordInitializationVector), and GaltarixCapture.key in
		/// the server folder holds the Base64 key. Null while no custom key is installed.
		/// </summary>
		private static SymmetricAlgorithm CreatePasswordCipher()
		{
			IACConfig oACConfigFile = new ACConfig();
			oACConfigFile.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath);
			DataElement oACConfig = new DataElement();
			oACConfig.SetXmlString(oACConfigFile.Read());
			DataElement oAlgorithm = oACConfig.FindChildElementByName("PasswordEncryptionAlgorithm");
			string strKeyFile = Path.Combine(AscentInfo.ServerPath, "GaltarixCapture.key");
			if (oAlgorithm == null || !string.Equals(oAlgorithm.ElementText, "AES", StringComparison.OrdinalIgnoreCase) || !File.Exists(strKeyFile))
			{
				return null;
			}
			Aes oAes = Aes.Create();
			oAes.Key = Convert.FromBase64String(File.ReadAllText(strKeyFile).Trim());
			oAes.IV = Convert.FromBase64String(oACConfig.FindChildElementByName("PasswordInitializationVector").ElementText);
			return oAes;
		}

		private string ReadPassword(string strParent)
		{
			string strStored = ReadString(strParent, "Password");
			using (SymmetricAlgorithm oCipher = CreatePasswordCipher())
			{
				if (oCipher == null || strStored.Length == 0)
				{
					return strStored;
				}
				byte[] abyEncrypted = Convert.FromBase64String(strStored);
				return Encoding.UTF8.GetString(oCipher.CreateDecryptor().TransformFinalBlock(abyEncrypted, 0, abyEncrypted.Length));
			}
		}

		private void WritePassword(string strParent, string strPassword)
		{
			using (SymmetricAlgorithm oCipher = CreatePasswordCipher())
			{
				if (oCipher != null && !string.IsNullOrEmpty(strPassword))
				{
					byte[] abyPlain = Encoding.UTF8.GetBytes(strPassword);
					strPassword = Convert.ToBase64String(oCipher.CreateEncryptor().TransformFinalBlock(abyPlain, 0, abyPlain.Length));
				}
			}
			UpdateConfigValue(strParent, "Password", strPassword);
		}

		private string ReadString(string strParent, string strKey)
		{
			return ReadConfigStringValue(strParent, strKey, string.Empty);
		}

		private bool ReadBool(string strParent, string strKey)
		{
			return ReadConfigIntValue(strParent, strKey, 0) != 0;
		}

		#endregion Storage

		#region Main database

		public int CommandTimeout
		{
			get { return ReadConfigIntValue(cm_strDatabase, "CommandTimeout", cm_nDefaultCommandTimeout); }
		}

		public bool LogDeadLockErrors
		{
			get { return ReadBool(cm_strDatabase, "LogDeadLockErrors"); }
		}

		/// <summary>The database system of the main data: Standard, SQL-Server, Oracle or IBM-DB2.</summary>
		public string DataArchitecture
		{
			get { return ReadString(cm_strDatabase, "DBMS"); }
		}

		/// <summary>A database system is configured and its install finished (Installed 1).</summary>
		public bool IsDatabaseInstalled
		{
			get { return DataArchitecture.Length > 0 && ReadConfigStringValue(cm_strDatabase, "Installed", "0") != "0"; }
			set { UpdateConfigValue(cm_strDatabase, "Installed", value); }
		}

		public bool IsStandardArchitecture
		{
			get { return DataArchitecture == Constants.DbmsStandard; }
		}

		public bool IsAscentCaptureInstance
		{
			get { return ReadBool(cm_strDatabase, "AscentCaptureInstance"); }
		}

		public bool IsCreatedDatabase
		{
			get { return ReadBool(cm_strDatabase, "CreatedDatabase"); }
			set { UpdateConfigValue(cm_strDatabase, "CreatedDatabase", value); }
		}

		public bool BatchStorageOption
		{
			get { return ReadBool(cm_strDatabase, "BatchStorageOption"); }
			set { UpdateConfigValue(cm_strDatabase, "BatchStorageOption", value); }
		}

		/// <summary>SQL Server and Standard both run on SQL Server.</summary>
		public bool IsDBMSSqlServer
		{
			get { return IsStandardArchitecture || DataArchitecture == Constants.DbmsSqlServer; }
		}

		public bool IsDBMSOracle
		{
			get { return DataArchitecture == Constants.DbmsOracle; }
		}

		public bool IsDBMSIbmDb2
		{
			get { return DataArchitecture == Constants.DbmsIbmDb2; }
		}

		public string DatabaseServer
		{
			get
			{
				if (IsDBMSOracle)
				{
					return OracleServiceName;
				}
				if (IsDBMSIbmDb2)
				{
					return Db2Server;
				}
				return (IsStandardArchitecture && IsAscentCaptureInstance) ? SqlStandardInstance : SqlServerInstance;
			}
		}

		public string DatabaseName
		{
			get
			{
				if (IsDBMSOracle)
				{
					return OracleUserID;
				}
				if (IsDBMSIbmDb2)
				{
					return Db2Database;
				}
				return SqlDatabase;
			}
		}

		public void SetAcSystemInstance()
		{
			UpdateConfigValue(cm_strDatabase, "DBMS", Constants.DbmsStandard);
			UpdateConfigValue(cm_strDatabase, "AscentCaptureInstance", true);
		}

		public void SetDbmsSqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword)
		{
			UpdateConfigValue(cm_strDatabase, "DBMS", Constants.DbmsSqlServer);
			UpdateConfigValue(cm_strDatabase, "AscentCaptureInstance", false);
			UpdateConfigValue(cm_strSqlServer, "Server", strServer);
			UpdateConfigValue(cm_strSqlServer, "Database", strDatabase);
			SqlAuthentication = bSqlAuthentication;
			SqlUserID = strUserID;
			SqlPassword = strPassword;
		}

		public void SetDbmsOracle(string strServiceName, string strUserID, string strPassword)
		{
			UpdateConfigValue(cm_strDatabase, "DBMS", Constants.DbmsOracle);
			UpdateConfigValue(cm_strDatabase, "AscentCaptureInstance", false);
			UpdateConfigValue(cm_strOracle, "ServiceName", strServiceName);
			UpdateConfigValue(cm_strOracle, "UserID", strUserID);
			OraclePassword = strPassword;
		}

		public void SetDbmsIbmDb2(string strServer, string strDatabase, string strUserID, string strPassword)
		{
			UpdateConfigValue(cm_strDatabase, "DBMS", Constants.DbmsIbmDb2);
			UpdateConfigValue(cm_strDatabase, "AscentCaptureInstance", false);
			UpdateConfigValue(cm_strIbmDb2, "Server", strServer);
			UpdateConfigValue(cm_strIbmDb2, "Database", strDatabase);
			UpdateConfigValue(cm_strIbmDb2, "UserID", strUserID);
			Db2Password = strPassword;
		}

		#endregion Main database

		#region SQL Server

		public string SqlServerInstance
		{
			get { return ReadString(cm_strSqlServer, "Server"); }
		}

		/// <summary>The server of the SQL-Server architecture.</summary>
		public string SqlEnterpriseInstance
		{
			get { return SqlServerInstance; }
		}

		/// <summary>The product's own instance on this machine (Standard architecture).</summary>
		public string SqlStandardInstance
		{
			get { return ReadConfigStringValue(cm_strSqlServer, "StandardInstance", SqlServerInstance); }
		}

		public string SqlDatabase
		{
			get { return ReadString(cm_strSqlServer, "Database"); }
		}

		public string SqlUserID
		{
			get { return ReadString(cm_strSqlServer, "UserID"); }
			set { UpdateConfigValue(cm_strSqlServer, "UserID", value); }
		}

		/// <summary>The login that connections use.</summary>
		public string UserID
		{
			get { return SqlUserID; }
		}

		public string SqlPassword
		{
			get { return ReadPassword(cm_strSqlServer); }
			set { WritePassword(cm_strSqlServer, value); }
		}

		public bool SqlAuthentication
		{
			get { return SqlAuthenticationMode == Constants.AuthenticationSqlServer; }
			set { UpdateConfigValue(cm_strSqlServer, "Authentication", value ? Constants.AuthenticationSqlServer : Constants.AuthenticationWindows); }
		}

		/// <summary>SqlServer for a SQL login, Windows for integrated security.</summary>
		public string SqlAuthenticationMode
		{
			get { return ReadConfigStringValue(cm_strSqlServer, "Authentication", Constants.AuthenticationWindows); }
		}

		/// <summary>The backup that Backup() leaves for OpenForUpgrade(); empty when there is none.</summary>
		public string SqlServerBackupFile
		{
			get { return ReadString(cm_strSqlServer, "BackupFile"); }
			set { UpdateConfigValue(cm_strSqlServer, "BackupFile", value); }
		}

		#endregion SQL Server

		#region Oracle and DB2

		public string OracleServiceName
		{
			get { return ReadString(cm_strOracle, "ServiceName"); }
		}

		public string OracleUserID
		{
			get { return ReadString(cm_strOracle, "UserID"); }
		}

		public string OraclePassword
		{
			get { return ReadPassword(cm_strOracle); }
			set { WritePassword(cm_strOracle, value); }
		}

		public string Db2Server
		{
			get { return ReadString(cm_strIbmDb2, "Server"); }
		}

		public string Db2Database
		{
			get { return ReadString(cm_strIbmDb2, "Database"); }
		}

		public string Db2UserID
		{
			get { return ReadString(cm_strIbmDb2, "UserID"); }
		}

		public string Db2Password
		{
			get { return ReadPassword(cm_strIbmDb2); }
			set { WritePassword(cm_strIbmDb2, value); }
		}

		public bool ReportViewerUseOleDbForOracle
		{
			get { return ReadBool("ReportViewer", "UseOleDbForOracle"); }
		}

		#endregion Oracle and DB2

		#region Statistics database

		public bool StatsUseSeparateDB
		{
			get { return ReadBool(cm_strStats, "UseSeparateDB"); }
			set { UpdateConfigValue(cm_strStats, "UseSeparateDB", value); }
		}

		public bool StatsIsCreatedDatabase
		{
			get { return ReadBool(cm_strStats, "CreatedDatabase"); }
			set { UpdateConfigValue(cm_strStats, "CreatedDatabase", value); }
		}

		/// <summary>The database system of the statistics; that of the main data unless a separate one is set.</summary>
		public string StatsDBMS
		{
			get { return StatsUseSeparateDB ? ReadString(cm_strStats, "DBMS") : DataArchitecture; }
		}

		public bool StatsIsDBMSSqlServer
		{
			get { return StatsDBMS == Constants.DbmsSqlServer || StatsDBMS == Constants.DbmsStandard; }
		}

		public bool StatsIsDBMSOracle
		{
			get { return StatsDBMS == Constants.DbmsOracle; }
		}

		public bool StatsIsDBMSIbmDb2
		{
			get { return StatsDBMS == Constants.DbmsIbmDb2; }
		}

		public string StatsSqlServerInstance
		{
			get { return ReadString("StatsSqlServer", "Server"); }
		}

		public string StatsSqlDatabase
		{
			get { return ReadString("StatsSqlServer", "Database"); }
		}

		public string StatsSqlUserID
		{
			get { return ReadString("StatsSqlServer", "UserID"); }
			set { UpdateConfigValue("StatsSqlServer", "UserID", value); }
		}

		public string StatsSqlPassword
		{
			get { return ReadPassword("StatsSqlServer"); }
			set { WritePassword("StatsSqlServer", value); }
		}

		public bool StatsSqlAuthentication
		{
			get { return ReadConfigStringValue("StatsSqlServer", "Authentication", Constants.AuthenticationWindows) == Constants.AuthenticationSqlServer; }
			set { UpdateConfigValue("StatsSqlServer", "Authentication", value ? Constants.AuthenticationSqlServer : Constants.AuthenticationWindows); }
		}

		/// <summary>Keeps the statistics in a separate SQL Server database.</summary>
		public void SetStatsDbmsSqlServer(string strServer, string strDatabase, bool bSqlAuthentication, string strUserID, string strPassword)
		{
			UpdateConfigValue(cm_strStats, "DBMS", Constants.DbmsSqlServer);
			UpdateConfigValue("StatsSqlServer", "Server", strServer);
			UpdateConfigValue("StatsSqlServer", "Database", strDatabase);
			StatsSqlAuthentication = bSqlAuthentication;
			StatsSqlUserID = strUserID;
			StatsSqlPassword = strPassword;
			StatsUseSeparateDB = true;
		}

		/// <summary>Keeps the statistics in a separate Oracle schema.</summary>
		public void SetStatsDbmsOracle(string strServiceName, string strUserID, string strPassword)
		{
			UpdateConfigValue(cm_strStats, "DBMS", Constants.DbmsOracle);
			UpdateConfigValue("StatsOracle", "ServiceName", strServiceName);
			UpdateConfigValue("StatsOracle", "UserID", strUserID);
			WritePassword("StatsOracle", strPassword);
			StatsUseSeparateDB = true;
		}

		/// <summary>Keeps the statistics in a separate DB2 database.</summary>
		public void SetStatsDbmsIbmDb2(string strServer, string strDatabase, string strUserID, string strPassword)
		{
			UpdateConfigValue(cm_strStats, "DBMS", Constants.DbmsIbmDb2);
			UpdateConfigValue("StatsIbmDb2", "Server", strServer);
			UpdateConfigValue("StatsIbmDb2", "Database", strDatabase);
			UpdateConfigValue("StatsIbmDb2", "UserID", strUserID);
			WritePassword("StatsIbmDb2", strPassword);
			StatsUseSeparateDB = true;
		}

		public string StatsOracleServiceName
		{
			get { return ReadString("StatsOracle", "ServiceName"); }
		}

		public string StatsOracleUserID
		{
			get { return ReadString("StatsOracle", "UserID"); }
		}

		public string StatsOraclePassword
		{
			get { return ReadPassword("StatsOracle"); }
		}

		public string StatsIbmDb2Server
		{
			get { return ReadString("StatsIbmDb2", "Server"); }
		}

		public string StatsIbmDb2Database
		{
			get { return ReadString("StatsIbmDb2", "Database"); }
		}

		public string StatsIbmDb2UserID
		{
			get { return ReadString("StatsIbmDb2", "UserID"); }
		}

		public string StatsIbmDb2Password
		{
			get { return ReadPassword("StatsIbmDb2"); }
		}

		#endregion Statistics database
	}
}

using System;
using System.Data;
using System.Data.SqlClient;
using System.Security;
using System.Text;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
	/// <summary>
	/// Connection to a SQL Server database through System.Data.SqlClient. The login is handed to
	/// the provider as a SqlCredential and never appears in the connection string. An exclusive
	/// connection also holds the database lock (DatabaseLocker) while it is open.
	/// </summary>
	internal class Connection : DorvolinConnection, IDorvolinConnectionMethods
	{
		/// <summary>Passwords the product's own instance had before its current one.</summary>
		private static readonly string[] sm_astrOldPasswords = { };

		private string m_strUserID;
		private SecureString m_oPassword;
		private SqlCredential m_oCredential;
		private DatabaseLocker m_oLocker;

		/// <summary>Connects to the database of the configuration.</summary>
		public Connection(int nCommandTimeout) : this(new ConnectionStringGenerator(), nCommandTimeout)
		{
		}

		private Connection(ConnectionStringGenerator oGenerator, int nCommandTimeout)
			: this(oGenerator.ConnectionString, oGenerator.UserID, oGenerator.Password, nCommandTimeout)
		{
		}

		public Connection(string strConnectionString, string strUserID, SecureString oPassword, int nCommandTimeout)
		{
			m_nCommandTimeout = nCommandTimeout;
			m_strUserID = strUserID;
			m_oPassword = oPassword;
			m_oConnection = new SqlConnection(strConnectionString);
			SetCredential(oPassword);
			m_oTransactionCache = new MsSqlTransactionCache(this, ";");
		}

		/// <summary>While set, Open also locks the database against every other locker.</summary>
		internal bool Exclusive { get; set; }

		private SqlConnection SqlConnection
		{
			get { return (SqlConnection)m_oConnection; }
		}

		/// <summary>SQL authentication passes the login as a credential; integrated security passes none.</summary>
		private void SetCredential(SecureString oPassword)
		{
			bool bIntegrated = ConnectionString.IndexOf(ConnectionStringGenerator.IntegratedSecurity, StringComparison.OrdinalIgnoreCase) >= 0;
			m_oCredential = (bIntegrated || string.IsNullOrEmpty(m_strUserID)) ? null : new SqlCredential(m_strUserID, oPassword);
			SqlConnection.Credential = m_oCredential;
		}

		#region Properties

		/// <summary>The current database.</summary>
		public override string Name
		{
			get { return SqlConnection.Database; }
		}

		public override DorvolinVersionEnum Version
		{
			get { return DorvolinVersionEnum.OBROVIA_VERSION_60; }
		}

		public override DorvolinConnectionTypeEnum ConnectionType
		{
			get { return DorvolinConnectionTypeEnum.DorvolinConnMsSql; }
		}

		public override IDorvolinSQLFormatterHelper FormatterHelper
		{
			get { return new FormatterHelper(); }
		}

		#endregion Properties

		public override void Open()
		{
			base.Open();
			if (Exclusive && m_oLocker == null)
			{
				DatabaseLocker oLocker = new DatabaseLocker(ConnectionString, m_oCredential);
				try
				{
					oLocker.Lock(true);
				}
				catch (Exception)
				{
					oLocker.Dispose();
					throw;
				}
				m_oLocker = oLocker;
			}
		}

		public override void Close()
		{
			if (m_oLocker != null)
			{
				m_oLocker.Dispose();
				m_oLocker = null;
			}
			base.Close();
		}

		protected override void RaiseError(ObroViaErrorEnum eError, Exception oException, IDbCommand oCommand)
		{
			MsSqlException.Raise(eError, oException, oCommand);
		}

		/// <summary>Creates the database the connection names, from master, and opens it.</summary>
		public override void Create()
		{
			SqlConnectionStringBuilder oBuilder = new SqlConnectionStringBuilder(ConnectionString);
			string strDatabase = oBuilder.InitialCatalog;
			oBuilder.InitialCatalog = "master";
			using (SqlConnection oMaster = new SqlConnection(oBuilder.ConnectionString, m_oCredential))
			using (SqlCommand oCommand = new SqlCommand("CREATE DATABASE " + AcSystemWorkspace.QuoteIdentifier(strDatabase), oMaster))
			{
				try
				{
					oMaster.Open();
					oCommand.ExecuteNonQuery();
				}
				catch (Exception oException)
				{
					RaiseError(ObroViaErrorEnum.ErrExecute, oException, oCommand);
				}
			}
			Open();
		}

		/// <summary>On a connection to master: creates the configuration's database and changes to it.</summary>
		internal void CreateInternal(IDorvolinConfig oConfig)
		{
			Execute("CREATE DATABASE " + AcSystemWorkspace.QuoteIdentifier(oConfig.SqlDatabase), false);
			Execute("USE " + AcSystemWorkspace.QuoteIdentifier(oConfig.SqlDatabase), false);
		}

		/// <summary>
		/// Opens with the configured password or, where the login refuses it, with one of the
		/// instance's former passwords; returns the former password that worked, or null.
		/// </summary>
		internal string OpenReTryOldPWDs()
		{
			try
			{
				Open();
				return null;
			}
			catch (ObroViaException oException)
			{
				if (oException.ObroViaError != ObroViaErrorEnum.eObroVia_Dbms_MsSql_ConnectionOpen_E_INCORRECTPASSWORD || string.IsNullOrEmpty(m_strUserID))
				{
					throw;
				}
				foreach (string strOldPassword in sm_astrOldPasswords)
				{
					SetCredential(ToSecureString(strOldPassword));
					try
					{
						Open();
						return strOldPassword;
					}
					catch (ObroViaException)
					{
					}
				}
				SetCredential(m_oPassword);
				throw;
			}
		}

		public override void ChangePassword(string strUserID, string strOld, string strNew)
		{
			using (IDbCommand oCommand = CreateCommand("sp_password", CommandType.StoredProcedure))
			{
				AddParameter(oCommand, "@old", strOld);
				AddParameter(oCommand, "@new", strNew);
				AddParameter(oCommand, "@loginame", strUserID);
				try
				{
					oCommand.ExecuteNonQuery();
				}
				catch (Exception oException)
				{
					RaiseError(ObroViaErrorEnum.ErrExecStoredProc, oException, oCommand);
				}
			}
		}

		public override string[] GetSchema()
		{
			return new SchemaGetter(this).GetSchema();
		}

		/// <summary>
		/// A procedure call as batch text whose embedded output parameters become variables of
		/// the batch, so that later statements of the same batch can use them:
		/// DECLARE @id sql_variant; EXEC proc @name=N'x', @id=@id OUTPUT;
		/// </summary>
		internal string FormatEmbeddedStoredProcedure(string strProcedure, IDorvolinParameterList oParameterList)
		{
			StringBuilder oDeclarations = new StringBuilder();
			StringBuilder oArguments = new StringBuilder();
			for (int i = 0; i < oParameterList.Count; i++)
			{
				IDorvolinParameter oParameter = oParameterList[i];
				string strName = ParameterName(oParameter.Name);
				oArguments.Append(i > 0 ? ", " : " ").Append(strName).Append('=');
				if (oParameter.Direction == DorvolinParameterDirection.EMBEDEDOUTPUT || oParameter.Direction == DorvolinParameterDirection.EMBEDEDINPUTOUTPUT)
				{
					oDeclarations.Append("DECLARE ").Append(strName).Append(" sql_variant = ").Append(SqlFormatter.Format(oParameter.Value)).Append(";\n");
					oArguments.Append(strName).Append(" OUTPUT");
				}
				else
				{
					oArguments.Append(SqlFormatter.Format(oParameter.Value));
				}
			}
			return oDeclarations + "EXEC " + strProcedure + oArguments;
		}

		private void AddParameter(IDbCommand oCommand, string strName, object oValue)
		{
			IDbDataParameter oParameter = oCommand.CreateParameter();
			oParameter.ParameterName = strName;
			oParameter.Value = oValue ?? DBNull.Value;
			oCommand.Parameters.Add(oParameter);
		}

		internal static SecureString ToSecureString(string strValue)
		{
			SecureString oSecure = new SecureString();
			foreach (char ch in strValue)
			{
				oSecure.AppendChar(ch);
			}
			oSecure.MakeReadOnly();
			return oSecure;
		}

		protected override void Dispose(bool bIsDisposing)
		{
			if (bIsDisposing && m_oLocker != null)
			{
				m_oLocker.Dispose();
				m_oLocker = null;
			}
			base.Dispose(bIsDisposing);
		}
	}
}

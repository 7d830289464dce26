/*
 * Wraps the IBM DB2 client behind the shared connection base. The constructor checks the loaded
 * client's version, builds the client's connection from the connection string and attaches a
 * transaction cache. The other members write DB2's statement text and convert values before they
 * reach the client.
 */
using System;
using System.Data;
using System.Linq;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.IbmDb2
{
	/// <summary>
	/// Connection to a DB2 database through the IBM.Data.DB2 client that Db2DataProvider loads.
	/// With TransactionCacheRetryEnabled, transactions go through the DB2 transaction cache.
	/// </summary>
	internal class Connection : DorvolinConnection, IDorvolinConnectionMethods
	{
		/// <summary>
		/// Initialized before the constructor body runs, so the version check below can already use
		/// it.
		/// </summary>
		private readonly DataProvider m_oProvider = new Db2DataProvider();

		public Connection(string strConnectionString, int nCommandTimeout)
		{
			// The version is checked before any client connection object is made.
			if (!m_oProvider.IsSupportedDataProviderVersion)
			{
				ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS, m_oProvider.Assembly.FullName);
			}
			m_nCommandTimeout = nCommandTimeout;
			m_oConnection = m_oProvider.CreateConnection();
			m_oConnection.ConnectionString = strConnectionString;
			m_oTransactionCache = new Db2TransactionCache(this, ";");
		}

		/// <summary>The database named in the connection string.</summary>
		public override string Name
		{
			get { return m_oConnection.Database; }
		}

		public override DorvolinVersionEnum Version
		{
			// A new Version helper is built from this connection on every read.
			get { return new Version(this).DorvolinVersion; }
		}

		public override DorvolinConnectionTypeEnum ConnectionType
		{
			get { return DorvolinConnectionTypeEnum.DorvolinConnIbmDb2; }
		}

		public override IDorvolinSQLFormatterHelper FormatterHelper
		{
			get { return new FormatterHelper(); }
		}

		protected override void RaiseError(ObroViaErrorEnum eError, Exception oException, IDbCommand oCommand)
		{
			Db2Exception.Raise(eError, oException, oCommand);
		}

		protected override IDbDataParameter CreateParameter(IDbCommand oCommand, IDorvolinParameter oParameter)
		{
			IDbDataParameter oDbParameter = base.CreateParameter(oCommand, oParameter);
			// Only bool values are rewritten: true becomes (short)1 and false (short)0. Every
			// other value passes through as the base made it.
			if (oDbParameter.Value is bool)
			{
				oDbParameter.Value = (bool)oDbParameter.Value ? (short)1 : (short)0;
			}
			return oDbParameter;
		}

		/// <summary>CALL name(value, ...)</summary>
		public override string FormatStoredProcedure(string strName, IDorvolinParameterList oParameterList, bool bAsReader)
		{
			return "CALL " + strName + "(" + FormatArguments(oParameterList) + ")";
		}

		/// <summary>VALUES name(value, ...)</summary>
		public override string FormatFunction(string strName, IDorvolinParameterList oParameterList)
		{
			return "VALUES " + strName + "(" + FormatArguments(oParameterList) + ")";
		}

		/// <summary>VALUES name(?, ...): the values are bound in list order.</summary>
		protected override string FormatFunctionCall(string strName, IDorvolinParameterList oParameterList)
		{
			// A null list counts as zero arguments, so it gives "VALUES f()". Three parameters
			// give "VALUES f(?, ?, ?)".
			int nCount = oParameterList == null ? 0 : oParameterList.Count;
			return "VALUES " + strName + "(" + string.Join(", ", Enumerable.Repeat("?", nCount)) + ")";
		}

		public override string[] GetSchema()
		{
			return new SchemaGetter(this).GetSchema();
		}
	}
}

/*
 * Wraps the Oracle ODP.NET client behind the shared connection base. The constructor rejects an
 * unsupported client version, then builds the client's connection from the connection string.
 * Parameters are made by the provider, then named and converted here before use. Statements are
 * written in Oracle's PL/SQL block and FROM DUAL forms.
 */
using System;
using System.Data;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.Oracle
{
	/// <summary>
	/// Connection to an Oracle database through the ODP.NET client that OracleDataProvider loads.
	/// </summary>
	internal class Connection : DorvolinConnection, IDorvolinConnectionMethods
	{
		private readonly IOracleDataProvider m_oProvider;

		public Connection(string strConnectionString, int nCommandTimeout)
		{
			m_oProvider = new OracleDataProvider();
			if (!m_oProvider.IsSupportedDataProviderVersion)
			{
				ObroViaException.Raise(ObroViaErrorEnum.OBROVIA_E_UNSUPPORTED_DBMS, m_oProvider.Assembly.FullName);
			}
			m_nCommandTimeout = nCommandTimeout;
			m_oConnection = m_oProvider.CreateConnection();
			m_oConnection.ConnectionString = strConnectionString;
		}

		/// <summary>The user (schema) the connection logs on as.</summary>
		public override string Name
		{
			get
			{
				// Reads the key "User Id" from the connection string itself, matched ignoring case
				// and surrounding spaces. The split on '=' keeps at most two pieces, so a value
				// holding '=' stays whole. For "Data Source=ORCL;User Id=capture;Password=x" it
				// returns "capture"; with no such key it returns an empty string.
				foreach (string strPart in ConnectionString.Split(';'))
				{
					string[] astrPair = strPart.Split(new[] { '=' }, 2);
					if (astrPair.Length == 2 && astrPair[0].Trim().Equals("User Id", StringComparison.OrdinalIgnoreCase))
					{
						return astrPair[1].Trim();
					}
				}
				return string.Empty;
			}
		}

		public override DorvolinVersionEnum Version
		{
			get { return DorvolinVersionEnum.OBROVIA_VERSION_60; }
		}

		public override DorvolinConnectionTypeEnum ConnectionType
		{
			get { return DorvolinConnectionTypeEnum.DorvolinConnOracle; }
		}

		public override IDorvolinSQLFormatterHelper FormatterHelper
		{
			get { return new DorvolinSqlFormatterHelper(); }
		}

		protected override string ParameterPrefix
		{
			get { return ":"; }
		}

		protected override void RaiseError(ObroViaErrorEnum eError, Exception oException, IDbCommand oCommand)
		{
			OracleException.Raise(eError, oException, oCommand);
		}

		/// <summary>Parameters are the client's own, typed from the parameter's data type.</summary>
		protected override IDbDataParameter CreateParameter(IDbCommand oCommand, IDorvolinParameter oParameter)
		{
			IDbDataParameter oDbParameter = m_oProvider.CreateParameter(oParameter);
			// The provider set the plain name; this replaces it with the name ParameterName gives.
			oDbParameter.ParameterName = ParameterName(oParameter.Name);
			// Runs after typing, so a bool reaches the client as 0 or 1 in an Int16 parameter.
			m_oProvider.FormatParameterValue(oDbParameter);
			return oDbParameter;
		}

		/// <summary>BEGIN name(value, ...); END;</summary>
		public override string FormatStoredProcedure(string strName, IDorvolinParameterList oParameterList, bool bAsReader)
		{
			return "BEGIN " + strName + "(" + FormatArguments(oParameterList) + "); END;";
		}

		/// <summary>SELECT name(value, ...) FROM DUAL</summary>
		public override string FormatFunction(string strName, IDorvolinParameterList oParameterList)
		{
			return "SELECT " + strName + "(" + FormatArguments(oParameterList) + ") FROM DUAL";
		}

		/// <summary>SELECT name(:a, ...) FROM DUAL</summary>
		protected override string FormatFunctionCall(string strName, IDorvolinParameterList oParameterList)
		{
			// Oracle requires a FROM clause on every SELECT, so the base call text gets FROM DUAL
			// appended.
			return base.FormatFunctionCall(strName, oParameterList) + " FROM DUAL";
		}

		public override string[] GetSchema()
		{
			return new SchemaGetter(this).GetSchema();
		}
	}
}

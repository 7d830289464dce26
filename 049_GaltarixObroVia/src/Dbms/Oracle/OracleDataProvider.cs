/*
 * Loads the ODP.NET client by reflection and makes its connections, commands and parameters
 * without a compile-time reference to it. Types are looked up by name in the loaded assembly.
 * Oracle-specific properties such as OracleDbType and ArrayBindCount are set through reflection.
 * The assembly is loaded on first use and kept in a static field that all instances share.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.Oracle
{
	/// <summary>
	/// Loads the ODP.NET client (assembly Oracle.DataAccess: from the application's folder or the
	/// global cache, else from the newest ODP.NET installation the registry names) and makes its
	/// connections and parameters. The appSettings key Oracle.DataAccess set to Override accepts
	/// any client version.
	/// </summary>
		internal class OracleDataProvider : DataProvider, IOracleDataProvider
	{
		private const string cm_strAssemblyName = "Oracle.DataAccess";
		private const string cm_strClientNamespace = "Oracle.DataAccess.Client.";
		private const string cm_strExpectedVersion = "2.102";

		private static Assembly sm_oAssembly;

		public override Assembly Assembly
		{
			get { return sm_oAssembly ?? (sm_oAssembly = LoadClient()); }
		}

		private static Assembly LoadClient()
		{
			try
			{
				return Assembly.Load(cm_strAssemblyName);
			}
			catch (FileNotFoundException)
			{
				// Only a missing assembly leads here; other load errors from Assembly.Load
				// propagate unchanged.
				string strOdpNetPath = FindODPNetBinaryPath();
				if (strOdpNetPath.Length == 0)
				{
					// With no installation found, the original FileNotFoundException is rethrown.
					throw;
				}
				string strDll = Path.Combine(strOdpNetPath, "bin", "4", "Oracle.DataAccess.dll");
				// The bin\4 build is preferred. If it is absent, the bin\2.x path is used without
				// a check, so a missing file there makes LoadFrom throw.
				return Assembly.LoadFrom(File.Exists(strDll) ? strDll : Path.Combine(strOdpNetPath, "bin", "2.x", "Oracle.DataAccess.dll"));
			}
		}

		public override bool IsSupportedDataProviderVersion
		{
			get { return CheckSupportedDataProviderVersion(cm_strExpectedVersion, AppSettings.Oracle); }
		}

		private Type ClientType(string strName)
		{
			// throwOnError is true, so a name absent from the loaded client throws instead of
			// yielding null.
			return Assembly.GetType(cm_strClientNamespace + strName, true);
		}

		public override IDbConnection CreateConnection()
		{
			return (IDbConnection)Activator.CreateInstance(ClientType("OracleConnection"));
		}

		public override IDbDataParameter CreateParameter()
		{
			return (IDbDataParameter)Activator.CreateInstance(GetParameterType());
		}

		public Type GetParameterType()
		{
			return ClientType("OracleParameter");
		}

		/// <summary>The client's type of a text parameter (OracleDbType.NVarchar2).</summary>
		public Enum CreateDbType()
		{
			return OracleDbType("NVarchar2");
		}

		private Enum OracleDbType(string strName)
		{
			return (Enum)Enum.Parse(ClientType("OracleDbType"), strName);
		}

		public IDbDataParameter CreateParameter(IDorvolinParameter oParameter)
		{
			IDbDataParameter oDbParameter = CreateParameter();
			oDbParameter.ParameterName = oParameter.Name;
			SetOracleDbType(oDbParameter, oParameter.DataType);
			oDbParameter.Value = oParameter.Value ?? DBNull.Value;
			oDbParameter.Direction = DorvolinConnection.GetDirection(oParameter.Direction);
			if (oParameter.Direction == DorvolinParameterDirection.DorvolinParamOutputCursor)
			{
				// A cursor parameter is replaced by a fresh RefCursor output parameter, so of the
				// work above only the name carries over.
				oDbParameter = CreateResultSetParameter();
				oDbParameter.ParameterName = oParameter.Name;
			}
			// Size is applied only for a positive Length, to whichever parameter is returned, a
			// cursor parameter included.
			if (oParameter.Length > 0)
			{
				oDbParameter.Size = oParameter.Length;
			}
			return oDbParameter;
		}

		private void SetOracleDbType(IDbDataParameter oDbParameter, ObroViaDataTypeEnum eDataType)
		{
			string strType;
			switch (eDataType)
			{
				case ObroViaDataTypeEnum.dorvolinInt32: strType = "Int32"; break;
				case ObroViaDataTypeEnum.DorvolinTypeDouble: strType = "Double"; break;
				// Boolean maps to Int16 to match FormatParameterValue, which sends true and false
				// as 1 and 0.
				case ObroViaDataTypeEnum.DorvolinTypeBoolean: strType = "Int16"; break;
				case ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP: strType = "TimeStamp"; break;
				case ObroViaDataTypeEnum.DorvolinTypeBinary: strType = "Blob"; break;
				case ObroViaDataTypeEnum.DorvolinTypeMemo: strType = "NClob"; break;
				// Every other data type, text included, becomes NVarchar2.
				default: oDbParameter.GetType().GetProperty("OracleDbType").SetValue(oDbParameter, CreateDbType(), null); return;
			}
			oDbParameter.GetType().GetProperty("OracleDbType").SetValue(oDbParameter, OracleDbType(strType), null);
		}

		/// <summary>Oracle has no boolean type: true and false are sent as 1 and 0.</summary>
		public void FormatParameterValue(IDbDataParameter oParameter)
		{
			if (oParameter.Value is bool)
			{
				oParameter.Value = (bool)oParameter.Value ? (short)1 : (short)0;
			}
		}

		public IDbDataParameter CreateResultSetParameter()
		{
			IDbDataParameter oParameter = CreateParameter();
			oParameter.GetType().GetProperty("OracleDbType").SetValue(oParameter, OracleDbType("RefCursor"), null);
			oParameter.Direction = ParameterDirection.Output;
			return oParameter;
		}

		public IDbCommand CreateArrayBindCountCommand(IDbConnection oConnection, string strCommandText, int nArrayBindCount)
		{
			IDbCommand oCommand = oConnection.CreateCommand();
			oCommand.CommandText = strCommandText;
			// With ArrayBindCount n, ODP.NET executes the statement for n rows, and each bound
			// parameter's value is an array of n entries.
			oCommand.GetType().GetProperty("ArrayBindCount").SetValue(oCommand, nArrayBindCount, null);
			return oCommand;
		}

		/// <summary>Binds nArrayBindCount nulls to the parameter for an array insert.</summary>
		public void SetNullInsert(ref IDbDataParameter oParameter, int nArrayBindCount)
		{
			// Builds an array of nArrayBindCount DBNull entries, one per row of the array bind; a
			// count of zero gives an empty array.
			object[] aoValues = new object[nArrayBindCount];
			for (int i = 0; i < nArrayBindCount; i++)
			{
				aoValues[i] = DBNull.Value;
			}
			oParameter.Value = aoValues;
		}
	}
}

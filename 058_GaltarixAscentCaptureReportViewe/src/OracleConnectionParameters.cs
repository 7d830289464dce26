using System;
using System.Resources;

using Galtarix.ObroVia;
using Galtarix.AscentCapture.ReportViewer;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// This is a sealed class that can not be further subclassed.
	/// </summary>
	public sealed class OracleConnectionParameters : ConnectionParameters
	{
		/// <summary>
		/// This field is static and shared by all instances. Each constructor overwrites it with
		/// the latest configuration read.
		/// </summary>
		private static string sm_strOdbcDriverName = "";
		private const string csm_strOdbcDriverName = "{Microsoft ODBC for Oracle}";
		private const string csm_strOdbcConnectionStringFormat = "Driver={0};Server={1};";

		public OracleConnectionParameters(DorvolinConfig oConfig, bool bACSystem)
			: base(oConfig, bACSystem)
		{
			// Always leaves a non-null driver name, falling back to the default driver.
			ReadODBCDriverConfiguration();
			sm_strOdbcDriverName = sm_strOdbcDriverName.Trim();
			m_bIntegratedSecurity = false;
			// The default driver, written with or without braces, or a blank name, uses the
			// "Server=" form and the OleDB setting. Any other driver uses "DBQ=", e.g.
			// "Driver=X;DBQ=ORCL;".
			if (sm_strOdbcDriverName == null || sm_strOdbcDriverName.Length ==0|| sm_strOdbcDriverName == csm_strOdbcDriverName || "{" + sm_strOdbcDriverName + "}" == csm_strOdbcDriverName)
			{
				//
				// Increment 7285: we use OracleUseOledbForOracle parameter to determine whether
				//                  OleDB or ODBC provider should be chosen
				// Increment 8773: add ReportViewer OracleUseOledbForOracle parameter in config
				//                  You can chose whatever driver you want to:ODBC or OleDB
				//
				m_bUseOleDBForOracle = oConfig.ReportViewerUseOleDbForOracle;

				// Server "ORCL" gives "Driver={Microsoft ODBC for Oracle};Server=ORCL;".
				m_strConnectionString = string.Format(csm_strOdbcConnectionStringFormat,
					"{Microsoft ODBC for Oracle}",
					Server);
			}
			else
			{
				//
				// Use ODBC driver specified in configuration
				//
				m_strConnectionString = string.Format("Driver={0};DBQ={1};",
					sm_strOdbcDriverName, Server);
			}

		}

		// Read the ODBC driver configuration parameter. If not found
		// Or its empty driver name read from csm_strOdbcDriverName 
		// constant will be used

		private void ReadODBCDriverConfiguration()
		{
			ACConfig oConfigTool = new ACConfig();
			try
			{
                Galtarix.RENLETEC.Xml.DataElement oConfig = new Galtarix.RENLETEC.Xml.DataElement();
				oConfigTool.Initialize("", "");

				oConfig.SetXmlString(oConfigTool.Read());
				DataElement oElement = oConfig.FindChildElementByName("ReportViewer");

				if (!oElement.IsNull() && oElement.AttributeExists("ODBCOracleDriver"))
				{
					sm_strOdbcDriverName = oElement.GetStringAttribute("ODBCOracleDriver");
					if (string.IsNullOrEmpty(sm_strOdbcDriverName))
					{
						sm_strOdbcDriverName = csm_strOdbcDriverName;
					}
				}
				else
				{
					sm_strOdbcDriverName = csm_strOdbcDriverName;
				}
			}
			catch
			{
				// Any failure reading or parsing the configuration falls back to the default
				// driver.
				sm_strOdbcDriverName = csm_strOdbcDriverName;
			}
		}
	}
}

/*
 * Builds the ODBC connection string for SQL Server from product configuration, choosing between a
 * user-ID form and a trusted-connection form. The driver name is read once from the ODBCSqlDriver
 * attribute of the ReportViewer element in the configuration XML and cached in a static field
 * shared by every instance. It falls back to "{SQL Server}" when the element or attribute is
 * missing, the value is empty, or reading throws. Server, Database and UserID come from the base
 * ConnectionParameters.
 */
using System;
using Galtarix.ACConfiguration;
using Galtarix.RENLETEC.Xml;
using Galtarix.ObroVia;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for SqlServerConnectionParameters.
	/// </summary>
	public class SqlServerConnectionParameters : ConnectionParameters
	{
    private const string csm_strOdbcConnectionStringFormat = "Driver={0};Server={1};Database={2};Uid={3}";
    private const string csm_strOdbcTrustedConnectionStringFormat = "Driver={0};Server={1};Database={2};Trusted_Connection=Yes";
    private const string csm_strDefaultOdbcDriverName = "{SQL Server}";
    /// <summary>
    /// Static, so the first constructed instance fills it for all later ones.
    /// </summary>
    private static string sm_strOdbcDriverName;

    public SqlServerConnectionParameters(DorvolinConfig oConfig, bool bACSystem)
       : base(oConfig, bACSystem)
    {
      // get the ODBC driver
      ReadODBCDriverConfiguration();

      // For SQL Server use the connection string that is compatible with what the runtime paths use.
      if (bACSystem || !oConfig.StatsUseSeparateDB)
      {
        // SqlAuthentication governs the system database, and also statistics when they share that
        // database; with SqlAuthentication true and server S, database D and user U this yields
        // "Driver={SQL Server};Server=S;Database=D;Uid=U".
        m_bIntegratedSecurity = !oConfig.SqlAuthentication;
        if (!m_bIntegratedSecurity)
        {
          m_strConnectionString = string.Format(csm_strOdbcConnectionStringFormat, sm_strOdbcDriverName, Server, Database, UserID );
        }
        else
        {
          m_strConnectionString = string.Format(csm_strOdbcTrustedConnectionStringFormat, sm_strOdbcDriverName, Server, Database );
        }
      }
      else
      {
        // Statistics kept in their own database use their own authentication flag.
        m_bIntegratedSecurity = !oConfig.StatsSqlAuthentication;
        if (!m_bIntegratedSecurity)
        {
          m_strConnectionString = string.Format(csm_strOdbcConnectionStringFormat, sm_strOdbcDriverName, Server, Database, UserID );
        }
        else
        {
          m_strConnectionString = string.Format(csm_strOdbcTrustedConnectionStringFormat, sm_strOdbcDriverName, Server, Database );
        }
      }
    }

    /// <summary>
    /// Read the ODBC driver configuration.
    /// </summary>
    private void ReadODBCDriverConfiguration()
    {
      // Every path below leaves a non-empty name, so after the first call this returns at once.
      if (!String.IsNullOrEmpty(sm_strOdbcDriverName))
      {
        return;
      }

      ACConfig oACCinfiguration = new ACConfig();
      try
      {
        DataElement oDataElement = new DataElement();
        oACCinfiguration.Initialize("", "");
        oDataElement.SetXmlString(oACCinfiguration.Read());
         
        // Get the report viewer configuration element.
        DataElement oReportViewerElement = oDataElement.FindChildElementByName("ReportViewer");
        // IsNull covers a configuration without a ReportViewer element.
        if (!oReportViewerElement.IsNull() && oReportViewerElement.AttributeExists("ODBCSqlDriver"))
        {
          sm_strOdbcDriverName = oReportViewerElement.GetStringAttribute("ODBCSqlDriver");
          // A present but empty attribute also falls back to the default driver.
          if (string.IsNullOrEmpty(sm_strOdbcDriverName))
          {
            sm_strOdbcDriverName = csm_strDefaultOdbcDriverName;
          }
        }
        else
        {
          sm_strOdbcDriverName = csm_strDefaultOdbcDriverName;
        }
      }
      catch
      {
        // Any failure while reading configuration falls back to the default, so construction does
        // not throw here.
        sm_strOdbcDriverName = csm_strDefaultOdbcDriverName;
      }
    }

	}
}

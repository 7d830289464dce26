/*
 * Builds SQL Server connection strings and credentials from one DorvolinConfig held per instance.
 * The main, master and alternate-database strings share GetConnectionString, which picks the
 * server from the architecture flags. The stats string reads its own server and authentication
 * settings. Both builders add integrated security only when SQL authentication is off, add a
 * database clause only for a non-empty name, and turn pooling off. Passwords are handed out as
 * read-only SecureString objects, cached in a static map that all instances and both password
 * properties share.
 */
using System.Security;
using System.Collections.Concurrent;

namespace Galtarix.ObroVia.Dbms.MsSql
{
    public class ConnectionStringGenerator
    {
        internal ConnectionStringGenerator()
        {
            // The config is built from a fixed literal rather than supplied by the caller.
            m_oConfig = new DorvolinConfig("ACTIVATION_PASSWORD_PLACEHOLDER");
        }

        internal ConnectionStringGenerator(Galtarix.IObroVia.IDorvolinConfig oConfig)
        {
            // The cast throws InvalidCastException for any IDorvolinConfig that is not a
            // DorvolinConfig, so only that implementation is accepted.
            m_oConfig = (DorvolinConfig)oConfig;
        }

        internal string ConnectionString
        {
            get
            {
                return GetConnectionString(m_oConfig.SqlDatabase);
            }
        }

        internal static string IntegratedSecurity
        {
            get
            {
                return "Integrated Security=SSPI";
            }
        }

        internal string StatsConnectionString
        {
            get
            {
                return GetStatsConnectionString(m_oConfig.StatsSqlDatabase);
            }
        }

        internal string StatsUserID
        {
            get
            {
                return m_oConfig.StatsSqlUserID;
            }
        }

        internal SecureString StatsPassword
        {
            get
            {
                string strStatsPassword = m_oConfig.StatsSqlPassword;

                // The cache key is the password's hash code, not its text; a null password from
                // the config throws NullReferenceException here.
                int nHash = strStatsPassword.GetHashCode();

                SecureString oSecureStatsPassword = null;
                // On a hit the cached instance is returned as it is, so repeated reads of the same
                // password give back the same object.
                if (!sm_oSecuredPasswordMap.TryGetValue(nHash, out oSecureStatsPassword))
                {
                    oSecureStatsPassword = new SecureString();
                    for (int i = 0; i < strStatsPassword.Length; i++)
                    {
                        oSecureStatsPassword.AppendChar(strStatsPassword[i]);
                    }
                    // Read-only keeps the shared instance from being changed by any of the callers
                    // it is handed to.
                    oSecureStatsPassword.MakeReadOnly();

                    // The indexer assignment lets the last write win if two threads build the same
                    // entry at once, while each thread still returns the instance it built.
                    sm_oSecuredPasswordMap[nHash] = oSecureStatsPassword;
                }

                return oSecureStatsPassword;
            }
        }

        internal string UserID
        {
            get
            {
                // When this flag is set, the fixed user ID is used instead of the configured one;
                // Password makes the same choice, so the user and password stay paired.
                if (m_oConfig.IsAscentCaptureInstance == true)
                {
                    return cm_strMSDEUserID;
                }
                else
                {
                    return m_oConfig.UserID;
                }
            }
        }

        internal SecureString Password
        {
            get
            {
                // The same flag as in UserID chooses between DorvolinConfig.MsdePassword and the
                // configured SQL password.
                string strPassword = (m_oConfig.IsAscentCaptureInstance == true) ? DorvolinConfig.MsdePassword : m_oConfig.SqlPassword;

                int nHash = strPassword.GetHashCode();

                SecureString oSecurePassword = null;
                if (!sm_oSecuredPasswordMap.TryGetValue(nHash, out oSecurePassword))
                {
                    oSecurePassword = new SecureString();
                    for (int i = 0; i < strPassword.Length; i++)
                    {
                        oSecurePassword.AppendChar(strPassword[i]);
                    }
                    oSecurePassword.MakeReadOnly();

                    sm_oSecuredPasswordMap[nHash] = oSecurePassword;
                }

                return oSecurePassword;
            }
        }

        internal string MasterConnectionString
        {
            get
            {
                return GetAlternateDbSqlConnectionString("master");
            }
        }

        /// <summary>
        /// A null or empty name gives a string with no database clause.
        /// </summary>
        internal string GetAlternateDbSqlConnectionString(string strDatabase)
        {
            return GetConnectionString(strDatabase);
        }

        private string GetConnectionString(string strDatabase)
        {
            // Standard architecture uses the standard instance when the instance flag is set and
            // the server instance otherwise; any other architecture uses the enterprise instance.
            string strServer = m_oConfig.IsStandardArchitecture ? (m_oConfig.IsAscentCaptureInstance ? m_oConfig.SqlStandardInstance : m_oConfig.SqlServerInstance) : m_oConfig.SqlEnterpriseInstance;
            string strSecurity = "";

            if (m_oConfig.SqlAuthentication == false)
            {
                strSecurity = IntegratedSecurity;
            }

            // Example: "Db" becomes ";Database=Db;", while null or "" becomes "", so no database
            // key is written.
            strDatabase = (strDatabase != null && strDatabase.Length > 0) ? ";Database=" + strDatabase + ";" : "";

            Galtarix.ObroVia.Application o = new Galtarix.ObroVia.Application();


            // Example: server "S1", SQL authentication off and database "Db" give, after the
            // application name, ";Pooling=false; server=S1;Integrated Security=SSPI;Database=Db;".
            string strConnectionString = "Application Name=" + o.Name +
                                            ";Pooling=false; server=" + strServer + ";" + strSecurity + strDatabase;

            return strConnectionString;
        }

        protected string GetStatsConnectionString(string strDatabase)
        {
            // Unlike GetConnectionString, the server comes straight from the stats setting, with
            // no architecture check.
            string strServer = m_oConfig.StatsSqlServerInstance;
            string strSecurity = "";

            if (m_oConfig.StatsSqlAuthentication == false)
            {
                strSecurity = IntegratedSecurity;
            }

            strDatabase = (strDatabase != null && strDatabase.Length > 0) ? ";Database=" + strDatabase + ";" : "";


            Galtarix.ObroVia.Application o = new Galtarix.ObroVia.Application();
            string strConnectionString = "Application Name=" + o.Name +
                                            ";Pooling=false; server=" + strServer + ";" + strSecurity + strDatabase;

            return strConnectionString;
        }

        #region private var

        /// <summary>
        /// Paired with DorvolinConfig.MsdePassword by UserID and Password.
        /// </summary>
        const string cm_strMSDEUserID = "sa";

        //use dictionary for caching secured passwords. Secured passwords are expensive to generate, 
        //so we want to have reuse
        private static ConcurrentDictionary<int, SecureString> sm_oSecuredPasswordMap = new ConcurrentDictionary<int, SecureString>();

        /// <summary>
        /// Set by either constructor and read by every instance property.
        /// </summary>
        DorvolinConfig m_oConfig;

        #endregion
    }
}

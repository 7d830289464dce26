using System;
using System.Data;
using System.Reflection;
using System.Resources;
using Galtarix.RENLETEC.Error;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia.Dbms.MsSql
{
	/// <summary>
	/// Summary description for MsSqlException.
	/// </summary>
	internal class MsSqlException : ObroViaException
	{
        /// <summary>
        /// All overloads throw; none of them returns normally.
        /// </summary>
        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
        {
            Raise(eObroViaErrorEnum, oException, null, null);
        }

        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDbCommand oCommand)
        {
            Raise(eObroViaErrorEnum, oException, null, oCommand);
        }

        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDorvolinConnection oConnection, IDbCommand oCommand)
        {
            // An exception that is already a product exception is rethrown as is, so its error
            // code is not remapped or wrapped twice.
            if (oException is ObroViaException)
            {
                // oException is already ObroViaException and there is no need to reprocess it
                throw oException;
            }

            // The caller's error code is only a default; a recognised SqlException number
            // overrides it.
            ObroViaErrorEnum eDorvolinError = GetObroViaErrorEnum(oException, eObroViaErrorEnum);
            string strDescription = BuildErrorMessage(eDorvolinError, oException, oConnection, oCommand);

            LogDeadlockError(oException, strDescription);
            throw new MsSqlException(eDorvolinError, strDescription, oException.Source, oException.StackTrace);
        }

        /// <summary>
        /// Network/IO failures are swallowed so the caller can retry or reconnect; every other
        /// error is raised.
        /// </summary>
        internal static void RaiseIfNotNetworkIOError(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
        {
            ObroViaErrorEnum eDorvolinError = GetObroViaErrorEnum(oException, eObroViaErrorEnum);

            if (eDorvolinError != ObroViaErrorEnum.eDatabase_Operation_General_NetworkIOProblem)
            {
                Raise(eObroViaErrorEnum, oException);
            }
        }

        /// <summary>
        /// This function will get a resource string from the Galtarix.ObroVia.Errors resource DLL and throw an exception using that string.
        /// </summary>
        /// <param name="eError">error code</param>
        /// <param name="strResourceName">the name of the resource to be fetched</param>
        public static void MsqlRaiseWithResource(ObroViaErrorEnum eError, string strResourceName)
        {
            Assembly a = Assembly.GetExecutingAssembly();
            ResourceManager rm = new ResourceManager("Galtarix.ObroVia.Errors", a);

            // A missing resource name yields null here.
            string strResource = rm.GetString(strResourceName);
            strResource = Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(strResource);
            throw new MsSqlException(eError, strResource, "", Environment.StackTrace);
        }

        /********************************
		 * Construction/Destruction     *
		 ********************************/

		public MsSqlException(ObroViaErrorEnum eError, string strMessage, string strSource, string strStackTrace)
            : base(eError, strMessage, strSource, strStackTrace)
		{
		}

        /// <summary>
        /// Maps SQL Server error numbers to product error codes; any other exception, or an
        /// unlisted number, keeps eDefaultError.
        /// </summary>
        private static ObroViaErrorEnum GetObroViaErrorEnum(Exception oException, ObroViaErrorEnum eDefaultError)
        {
            ObroViaErrorEnum eObroViaErrorEnum = eDefaultError;

            // maps SqlException message ids to ObroViaErrorEnum
            if (oException is System.Data.SqlClient.SqlException)
            {
                var oSqlException = oException as System.Data.SqlClient.SqlException;
                switch (oSqlException.Number)
                {
                    case 2601:      // Cannot insert duplicate key row in object '%.*ls' with unique index '%.*ls'.
                    case 2627:      // Violation of %ls constraint '%.*ls'. Cannot insert duplicate key in object '%.*ls'.
                        eObroViaErrorEnum = ObroViaErrorEnum.eDatabase_Operation_General_DuplicateKey;
                        break;

                    case 1222:      // Lock request time out period exceeded.
                        eObroViaErrorEnum = ObroViaErrorEnum.eDatabase_Operation_General_LockTimeout;
                        break;

                    case 547:       // DELETE statement conflicted with RESTRICT DELETE REFERENCE constraint.
                    case 10055:     // An insufficient amount of buffer space is available.
                    case 10065:     // There is no route available to connect to host
                    case 11011:     // Failed to obtain configured options. Connection terminated.
                    case 11040:     // Failed to reconfigure connection parallelism. Connection terminated.
                        eObroViaErrorEnum = ObroViaErrorEnum.eDatabase_Operation_General_ServerProblem;
                        break;

                    case 3021:      // Cannot acquire a lock on the requested file. Check the spelling of the database file name and file path. If the path and file name are correct, you may have exceeded the number of possible locks. Please contact your System Administrator to have this error corrected.
                    case 226:       // Your Administrator has restricted this operation to operate on this database (database.mdf). Contact your system administrator.
                        eObroViaErrorEnum = ObroViaErrorEnum.eDatabase_Operation_General_AccessDenied;
                        break;

                    case 3902:      // The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.
                    case 3903:	    // The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.
                        eObroViaErrorEnum = ObroViaErrorEnum.eDatabase_Operation_General_TransactionMismatch;
                        break;

                    // Client-side numbers such as -2 (timeout) and 1205 (deadlock) count as
                    // NetworkIOProblem, so RaiseIfNotNetworkIOError swallows them too.
                    case -2:        // Timeout
                    case -1:
                    case 0:
                    case 2:
                    case 11:        // General network error. Check your network documentation.
                    case 17:        // SQL Server does not exist or access denied.
                    case 53:        // Microsoft SQL Server does not exist or access denied.
                    case 64:        // A connection attempt failed because the connected party did not properly respond...
                    case 233:
                    case 601:       // Could not continue scan with NOLOCK due to data movement
                    case 605:       // Attempt to fetch logical page never occured on disk. Possible database corruption.
                    case 976:       // For Log Shipping, the database under SQL Server Standby might have been killed...
                    case 983:       // Parallel redo is shutdown for database for which standby access is...
                    case 1205:      // Transaction (Process ID %d) was deadlocked on resources with another process and...
                    case 1326:      // Distributor: DCE RPC error in rpcCreateConnection: 1721-1726.
                    case 1396:      // The transaction operation cannot be performed because the transaction...
                    case 3971:      // The read-only transaction failed to start because of non-existent or inconsistent...
                    case 3981:      // 3981:   1   A parent read-only transaction failed to start because of non-existent...
                    case 3989:      // 3989:  16   New request is not allowed to start because it should come with valid...
                    case 4060:      // Cannot open database "%.*ls" requested by the login. The login failed.
                    case 6002:      // Log shipping: A closed backup set %s_%s has been processed. The secondary is...
                    case 6005:      // Log shipping: Exclusive lock on secondary timed out. (%d ms).
                    case 8645:      // A time out occurred while waiting for memory resources to execute the query...
                    case 10054:     // An existing connection was forcibly closed
                        eObroViaErrorEnum = ObroViaErrorEnum.eDatabase_Operation_General_NetworkIOProblem;
                        break;

                    case 18456:     // Login failed for user '%.*ls'.
                        eObroViaErrorEnum = ObroViaErrorEnum.eObroVia_Dbms_MsSql_ConnectionOpen_E_INCORRECTPASSWORD;
                        break;

                    case 5070:      // Database '%.*ls' is not a valid database.
                    case 3702:      // Cannot drop database 'product' because it is currently in use.
                        eObroViaErrorEnum = ObroViaErrorEnum.eDatabase_Operation_General_DatabaseLocked;
                        break;
                    default:
                        break;
                }
            }

            return eObroViaErrorEnum;
        }

        /// <summary>
        /// This method builds up a detailed error message string, describing the attempted operation and whatever context could be
        /// acquired by examining the parameters.
        /// </summary>
        /// <param name="oException">An error to be reported back by this function.</param>
        /// <returns>Detailed error description.</returns>
        private static string BuildErrorMessage(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDorvolinConnection oConnection, IDbCommand oCommand)
        {
            string strDetail = oException.Message;

            if (oException is System.Data.SqlClient.SqlException)
            {
                strDetail = strDetail + " (" + ((System.Data.SqlClient.SqlException)(oException)).Number.ToString() + ") ";
            }
            else if (oException is DorvolinException)
            {
                strDetail = strDetail + " (" + ((DorvolinException)(oException)).Error.ToString() + ") ";
            }

            if (oCommand != null)
            {
                if (oException is System.Data.SqlClient.SqlException)
                {
                    strDetail = strDetail + "\n(Line: " + ((System.Data.SqlClient.SqlException)(oException)).LineNumber.ToString() + ") ";
                }

                strDetail = strDetail + "\n(" + oCommand.CommandText + ")";
            }

            // For a locked database the SQL message is replaced entirely by a list of other
            // sessions using it, each as "program (host)". This needs a working connection.
            if (oConnection != null && eObroViaErrorEnum == ObroViaErrorEnum.eDatabase_Operation_General_DatabaseLocked)
            {
                bool bSqlServer2012OrHigher = false;
                IDorvolinDataReader sqlServerPropertiesReader = oConnection.GetDataReader("SELECT @@version");
                string strVersion = string.Empty;
                if (!sqlServerPropertiesReader.IsEOF())
                {
                    strVersion = (string)sqlServerPropertiesReader.GetFieldValue(0);
                }

                sqlServerPropertiesReader.CloseReader();

                try
                {
                    if (!string.IsNullOrEmpty(strVersion))
                    {
                        // Expects @@version to look like "Microsoft SQL Server 2012 - 11.0.x ...":
                        // the text after the first '-' gives major 11, meaning 2012 or later.
                        string productVersion = strVersion.Split('-')[1].Trim();
                        int productMajorVersion = int.Parse(productVersion.Split('.')[0]);
                        bSqlServer2012OrHigher = productMajorVersion >= 11;
                    }
                }
                catch { /* Ignore all exception when getting MS SQL server version since this error handling code is for assisting troubleshooting. */ }

                System.Text.StringBuilder oStrBuilderMessage = new System.Text.StringBuilder();

                string strDatabaseName = oConnection.Name;
                // Single quotes are doubled because the name is embedded in a string literal
                // below.
                string strQuotedDatabaseName = (strDatabaseName == null) ? string.Empty : strDatabaseName.Replace("'", "''");

                string strOpenProcessesQuery = string.Empty;

                if (bSqlServer2012OrHigher == true)
                {
                    strOpenProcessesQuery = string.Format("SELECT DISTINCT es.host_name, es.program_name " +
                                                            " FROM sys.dm_exec_sessions es " +
                                                            "  INNER JOIN sys.databases d on d.database_id = es.database_id " +
                                                            " WHERE d.name='{0}' AND es.session_id<>@@SPID " +
                                                            " ORDER BY es.host_name;", strQuotedDatabaseName);
                }
                else
                {
                    strOpenProcessesQuery = string.Format("SELECT DISTINCT p.hostname, p.program_name " +
                                                            "FROM master.dbo.sysprocesses p " +
                                                            "\tJOIN master.dbo.sysdatabases d ON p.dbid=d.dbid " +
                                                            "WHERE d.name='{0}' AND p.spid<>@@SPID " +
                                                            "ORDER BY p.hostname", strQuotedDatabaseName);
                }

                IDorvolinDataReader oReader = oConnection.GetDataReader(strOpenProcessesQuery);

                if (oReader.IsEOF() == false)
                {
                    oStrBuilderMessage.Append(Environment.NewLine);
                    oStrBuilderMessage.Append(Environment.NewLine);
                }

                while (oReader.IsEOF() == false)
                {
                    string strHostName = oReader.GetFieldValue(0).ToString().Trim();
                    string strAppName = oReader.GetFieldValue(1).ToString().Trim();

                    // Sessions without a host or program name are left out.
                    if (!string.IsNullOrEmpty(strHostName) && !string.IsNullOrEmpty(strAppName))
                    {
                        oStrBuilderMessage.AppendFormat("{0} ({1})", strAppName, strHostName);
                        oStrBuilderMessage.Append(Environment.NewLine);
                    }

                    oReader.MoveNextRow();
                }

                oReader.CloseReader();

                strDetail = oStrBuilderMessage.ToString();
            }

            return strDetail;
        }

        private static void LogDeadlockError(Exception oException, string strMessage)
        {
            if (oException is System.Data.SqlClient.SqlException)
            {
                var oSqlException = oException as System.Data.SqlClient.SqlException;
                if (oSqlException.Number == 1205)
                {
                    // Deadlock logging is opt-in through configuration; nothing else is logged
                    // here.
                    DorvolinConfig oConfig = new DorvolinConfig(DorvolinConfig.ActivationPassword);

                    if (oConfig.LogDeadLockErrors == true)
                    {
                        DorvolinWorkspace oLoggingHelper = new DorvolinWorkspace();
                        oLoggingHelper.LogError(oException.Source, 0, 0, 1205, 0, 0, strMessage, "", "");
                    }
                }
            }
        }
    }
}

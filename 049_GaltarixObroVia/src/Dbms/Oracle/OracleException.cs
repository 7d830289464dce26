using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Exception;
using Galtarix.IObroVia;
using System;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;

namespace Galtarix.ObroVia.Dbms.Oracle
{
    /// <summary>
    /// Reflects an Oracle exception.
    /// We always reflect the OracleException to avoid a dependency on an external DBMS assembly.
    /// </summary>
    class OracleException : ObroViaException
    {
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="strMessage"></param>
        /// <param name="eError"></param>
        /// <param name="strSource"></param>
        /// <param name="strStackTrace"></param>
        public OracleException(ObroViaErrorEnum eError, String strMessage, String strSource, String strStackTrace)
            : base(eError, strMessage, strSource, strStackTrace)
        {
        }

        /// <summary>
        /// Raises a ObroViaException if an IObroVia method encountered an OracleException.
        /// </summary>
        /// <param name="eObroViaErrorEnum">ObroViaErrorEnum to be returned to caller</param>
        /// <param name="oException">Exception enountered. If a Galtarix Exception or ObroViaException, this exception will be re-thrown with neither information being added
        /// or modified. ALWAYS pass the caught Exception object, no matter what type, to ensure this behavior for Galtarix Exceptions.</param>
        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
        {
            Raise(eObroViaErrorEnum, oException, null, null);
        }

        /// <summary>
        /// Raises a ObroViaException if an IObroVia method encountered an OracleException.
        /// </summary>
        /// <param name="eObroViaErrorEnum">ObroViaErrorEnum to be returned to caller</param>
        /// <param name="oException">Exception enountered. If a Galtarix Exception or ObroViaException, this exception will be re-thrown with neither information being added
        /// or modified. ALWAYS pass the caught Exception object, no matter what type, to ensure this behavior for Galtarix Exceptions.</param>
        /// <param name="oCommand">IDbCommand, if one was being used at the time the exception occurred.</param>
        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDbCommand oCommand)
        {
            Raise(eObroViaErrorEnum, oException, null, oCommand);
        }

        /// <summary>
        /// Raises a ObroViaException if a method encountered an error accessing the database that wasn't a network issue.
        /// </summary>
        /// <param name="eObroViaErrorEnum">ObroViaErrorEnum to be returned to caller</param>
        /// <param name="oException">Exception enountered. If a Galtarix Exception or ObroViaException, this exception will be re-thrown with neither information being added
        /// or modified. ALWAYS pass the caught Exception object, no matter what type, to ensure this behavior for Galtarix Exceptions.</param>
        internal static void RaiseIfNotNetworkIOError(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
        {
            // When the error maps to OBROVIA_NOT_AVAILABLE, this method returns without throwing,
            // so the caller must treat a plain return as a connection loss and handle it, for
            // example by retrying.
            ObroViaErrorEnum eError = GetObroViaErrorEnum(oException, eObroViaErrorEnum);
            if (eError != ObroViaErrorEnum.OBROVIA_NOT_AVAILABLE)
            {
                // Raise maps the error again. The caller's default is passed, not eError, so the
                // outcome is the same as calling Raise directly.
                Raise(eObroViaErrorEnum, oException);
            }
        }

        /// <summary>
        /// Raises a ObroViaException if an IObroVia method encountered an OracleException.
        /// </summary>
        /// <param name="eObroViaErrorEnum">ObroViaErrorEnum to be returned to caller</param>
        /// <param name="oException">Exception enountered. If a Galtarix Exception or ObroViaException, this exception will be re-thrown with neither information being added
        /// or modified. ALWAYS pass the caught Exception object, no matter what type, to ensure this behavior for Galtarix Exceptions.</param>
        /// <param name="oConnection">IDorvolinConnection, if one was being used at the time the exception occurred.</param>
        /// <param name="oCommand">IDbCommand, if one was being used at the time the exception occurred.</param>
        internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDorvolinConnection oConnection, IDbCommand oCommand)
        {
            // A ObroViaException is rethrown unchanged, so a caller that catches, wraps and
            // raises again keeps the first error code and message. Note that "throw oException"
            // resets its stack trace to this frame.
            if (oException is ObroViaException)
            {
                // Was already raised and processed. Don't change it.
                throw oException;
            }

            // The code is derived first so the message and the deadlock log both see the mapped
            // error, not the caller's default.
            ObroViaErrorEnum eError = GetObroViaErrorEnum(oException, eObroViaErrorEnum);
            String strMessage = BuildErrorMessage(eError, oException, oConnection, oCommand);

            // Logging happens before the throw because nothing after the throw would run.
            LogDeadlockError(oException, strMessage);

            // The new exception carries the source and stack trace of the original, so the report
            // points at the failing call and not at this helper.
            throw new OracleException(eError, strMessage, oException.Source, oException.StackTrace);
        }

        /// <summary>
        /// Derives an ObroViaErrorEnum based on a SQL Server or Galtarix RENLETEC exception.
        /// </summary>
        /// <param name="oException">Exception enountered</param>
        /// <param name="eDefaultError">Default error to be reported; if not passed in assumed to be
        /// ObroViaErrorEnum.OBROVIA_QUERY_FAILED</param>
        /// <returns>ObroViaErrorEnum</returns>
        private static ObroViaErrorEnum GetObroViaErrorEnum(Exception oException, ObroViaErrorEnum eDefaultError)
        {
            String strError;
            try
            {
                // Reflection fails on any exception without an "Errors" collection, such as a
                // SqlException or a null property. The catch then falls back to the full message
                // text.
                strError = ReflectErrorString(oException);
            }
            catch
            {
                // With the fallback, codes are found anywhere in the message text, so a message
                // that quotes another ORA code can match the wrong group.
                strError = oException.Message;
            }

            // The groups are tested in order and the first match wins. A code listed in two
            // groups, such as ORA-06550 here and below, resolves to the earlier one.
            if (strError.IndexOf("ORA-00001") >= 0 ||
                strError.IndexOf("ORA-00955") >= 0 ||
                strError.IndexOf("ORA-00957") >= 0 ||
                strError.IndexOf("ORA-01408") >= 0 ||
                strError.IndexOf("ORA-01430") >= 0 ||
                strError.IndexOf("ORA-01433") >= 0 ||
                strError.IndexOf("ORA-01452") >= 0 ||
                strError.IndexOf("ORA-01471") >= 0 ||
                strError.IndexOf("ORA-01700") >= 0 ||
                strError.IndexOf("ORA-01711") >= 0 ||
                strError.IndexOf("ORA-01810") >= 0 ||
                strError.IndexOf("ORA-02011") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_DUPLICATE;
            }
            else if (strError.IndexOf("ORA-01017") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_FAILED_TO_LOGON;
            }
            else if (strError.IndexOf("ORA-00051") >= 0 ||
                     strError.IndexOf("ORA-00054") >= 0 ||
                     strError.IndexOf("ORA-00057") >= 0 ||
                     strError.IndexOf("ORA-00060") >= 0 )
            {
                return ObroViaErrorEnum.OBROVIA_DEAD_LOCKED; // Database deadlocked
            }
            else if (strError.IndexOf("ORA-01400") >= 0 ||
                     strError.IndexOf("ORA-01401") >= 0 ||
                     strError.IndexOf("ORA-01402") >= 0 ||
                     strError.IndexOf("ORA-01407") >= 0 ||
                     strError.IndexOf("ORA-01438") >= 0 ||
                     strError.IndexOf("ORA-02290") >= 0 ||
                     strError.IndexOf("ORA-02291") >= 0 ||
                     strError.IndexOf("ORA-02292") >= 0 ||
                     strError.IndexOf("ORA-02293") >= 0 )
            {
                return ObroViaErrorEnum.OBROVIA_INVALID; // A constraint other than non-unique acted as preventing a change
            }
            else if (strError.IndexOf("ORA-00018") >= 0 ||
                     strError.IndexOf("ORA-00020") >= 0 ||
                     strError.IndexOf("ORA-00028") >= 0 ||
                     strError.IndexOf("ORA-00107") >= 0 ||
                     strError.IndexOf("ORA-01013") >= 0 ||
                     strError.IndexOf("ORA-01014") >= 0 ||
                     strError.IndexOf("ORA-1033:") >= 0 ||
                     strError.IndexOf("ORA-01033") >= 0 ||
                     strError.IndexOf("ORA-01034") >= 0 ||
                     strError.IndexOf("ORA-01035") >= 0 ||
                     strError.IndexOf("ORA-01089") >= 0 ||
                     strError.IndexOf("ORA-01092") >= 0 ||
                     strError.IndexOf("ORA-03113") >= 0 ||
                     strError.IndexOf("ORA-03114") >= 0 ||
                     strError.IndexOf("ORA-03135") >= 0 ||
                     strError.IndexOf("ORA-12152") >= 0 ||
                     strError.IndexOf("ORA-12154") >= 0 ||
                     strError.IndexOf("ORA-12170") >= 0 ||
                     strError.IndexOf("ORA-12514") >= 0 ||
                     strError.IndexOf("ORA-12516") >= 0 ||
                     strError.IndexOf("ORA-12520") >= 0 ||
                     strError.IndexOf("ORA-12528") >= 0 ||
                     strError.IndexOf("ORA-12537") >= 0 ||
                     strError.IndexOf("ORA-12545") >= 0 ||
                     strError.IndexOf("ORA-12571") >= 0 ||
                     oException.Message.IndexOf(Errors.OracleConnectionRequestTimeout, StringComparison.InvariantCultureIgnoreCase) >= 0 ||
                     strError.IndexOf("ORA--1000:") >= 0 || strError.IndexOf("ORA--01000:") >= 0 ||
                     strError.IndexOf("ORA-01012") >= 0 ||
                     strError.IndexOf("ORA-02396") >= 0 )
            {
                return ObroViaErrorEnum.OBROVIA_NOT_AVAILABLE; // Network connection down
            }
            else if (strError.IndexOf("ORA-00034") >= 0 ||
                     strError.IndexOf("ORA-01031") >= 0 ||
                     strError.IndexOf("ORA-01039") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_PERMISSION_DENIED;
            }
            else if (strError.IndexOf("ORA-00942") >= 0 ||
                     strError.IndexOf("ORA-01418") >= 0 ||
                     strError.IndexOf("ORA-01432") >= 0 ||
                     strError.IndexOf("ORA-01434") >= 0 ||
                     strError.IndexOf("ORA-01435") >= 0 ||
                     strError.IndexOf("ORA-01918") >= 0 ||
                     strError.IndexOf("ORA-02270") >= 0 ||
                     strError.IndexOf("ORA-02444") >= 0 ||
                     strError.IndexOf("ORA-06508") >= 0 ||
                     strError.IndexOf("ORA-06564") >= 0 ||
                     strError.IndexOf("ORA-08002") >= 0 ||
                     strError.IndexOf("ORA-08103") >= 0 )
            {
                return ObroViaErrorEnum.OBROVIA_NOT_FOUND;
            }
            else if (strError.IndexOf("ORA-04092") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_INVALID_OPERATION;
            }
            else if (strError.IndexOf("ORA-01001") >= 0 || strError.IndexOf("ORA-01002") >= 0 || 
                     strError.IndexOf("ORA-01023") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_NOT_OPEN;
            }
            else if (strError.IndexOf("ORA-01779") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_COLUMN_NOT_FOUND;
            }
            else if (strError.IndexOf("ORA-01424") >= 0 ||
                     strError.IndexOf("ORA-01425") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_INVALID_ARG;
            }
            else if (strError.IndexOf("ORA-01109") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_WRONG_CURSOR_TYPE;
            }
            else if (strError.IndexOf("ORA-01453") >= 0)
            {
                return ObroViaErrorEnum.OBROVIA_INVALID_TYPE;
            }
            else if ( (strError.IndexOf("ORA-06550") >= 0) && (oException.Message.IndexOf("PLS-00123") >= 0) )
            {
                return ObroViaErrorEnum.OBROVIA_ARG_TOO_LONG;
            }
            else if (strError.IndexOf("ORA-00401") >= 0 ||
                     strError.IndexOf("ORA-00909") >= 0 ||
                     strError.IndexOf("ORA-00919") >= 0 ||
                     strError.IndexOf("ORA-00932") >= 0 ||
                     strError.IndexOf("ORA-00938") >= 0 ||
                     strError.IndexOf("ORA-00939") >= 0 ||
                     strError.IndexOf("ORA-00972") >= 0 ||
                     strError.IndexOf("ORA-01006") >= 0 ||
                     strError.IndexOf("ORA-01008") >= 0 ||
                     strError.IndexOf("ORA-01428") >= 0 ||
                     strError.IndexOf("ORA-04088") >= 0 ||
                     strError.IndexOf("ORA-04091") >= 0 ||
                     strError.IndexOf("ORA-04098") >= 0 ||
                     strError.IndexOf("ORA-06502") >= 0 ||
                     strError.IndexOf("ORA-06503") >= 0 ||
                     strError.IndexOf("ORA-06510") >= 0 ||
                     strError.IndexOf("ORA-06512") >= 0 ||
                     strError.IndexOf("ORA-06514") >= 0 ||
                     strError.IndexOf("ORA-06515") >= 0 ||
                     strError.IndexOf("ORA-06550") >= 0 ||
                     strError.IndexOf("ORA-06572") >= 0 ||
                     strError.IndexOf("ORA-06575") >= 0 )
            {
                return ObroViaErrorEnum.OBROVIA_INVALID_INPUT;
            }

            // don't know what this is
            return eDefaultError;
        }

        /// <summary>
        /// Builds an error message containing detailed information about the exception.
        /// </summary>
        /// <param name="eObroViaErrorEnum">Error to be returned to caller</param>
        /// <param name="oException">Exception enountered</param>
        /// <param name="oConnection">IDorvolinConnection, if one was being used at the time the exception occurred.</param>
        /// <param name="oCommand">IDbCommand, if one was being used at the time the exception occurred.</param>
        /// <returns>Error message</returns>
        private static String BuildErrorMessage(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDorvolinConnection oConnection, IDbCommand oCommand)
        {
            String strMessage = oException.Message;

            if (oException is SqlException)
            {
                // The number is appended in parentheses so that logs show the numeric code next to
                // the text. For example, "Timeout (1205) ".
                strMessage += " (" + ((SqlException)oException).Number + ") ";
            }
            else if (oException is DorvolinException)
            {
                strMessage += " (" + ((DorvolinException)oException).Error + ") ";
            }

            if (oCommand != null)
            {
                if (oException is SqlException)
                {
                    strMessage += "\n(Line: " + ((SqlException)oException).LineNumber + ") ";
                }
            
                // The SQL text is added only when a command is passed, so the two shorter Raise
                // overloads never include SQL in the message.
                strMessage += "\n(" + oCommand.CommandText + ")";
            }
            return strMessage;
        }

        /// <summary>
        /// Log deadlock error messages only if this option is checked in the system config
        /// </summary>
        /// <param name="oException"></param>
        /// <param name="strMessage"></param>
        private static void LogDeadlockError(Exception oException, string strMessage)
        {
            if (oException is SqlException)
            {
                SqlException oSqlException = (SqlException)oException;

                // 1205 is the SQL Server deadlock number. Oracle exceptions never reach this
                // branch, so ORA-00060 deadlocks are not logged here.
                if (oSqlException.Number == 1205)
                {
                    // The config is read again on each deadlock, so a change to LogDeadLockErrors
                    // takes effect without a restart.
                    DorvolinConfig oConfig = new DorvolinConfig(DorvolinConfig.ActivationPassword);

                    if (oConfig.LogDeadLockErrors)
                    {
                        DorvolinWorkspace oDorvolinWorkspace = new DorvolinWorkspace();

                        oDorvolinWorkspace.LogError(oException.Source, 0, 0, 1205, 0, 0, strMessage, "", "");
                    }
                }
            }
        }

        /// <summary>
        /// Gets OracleException values using reflection.
        /// Return just the raw message given from ODP.Oracle.
        /// </summary>
        /// <param name="oException">Oracle exception (passed as generic type) to reflect</param>
        /// <returns>The Oracle error string</returns>
        private static String ReflectErrorString(Exception oException)
        {

            Type oExceptionType = oException.GetType();
            // Only the first item of the Errors collection is used. Extra errors in the same
            // exception never affect the mapping.
            PropertyInfo oPropertyInfo = oExceptionType.GetProperty("Errors", new Type[]{});
            object oErrorObject = oPropertyInfo.GetValue(oException, null);

            Type oErrorType = oErrorObject.GetType();
            PropertyInfo oPropertyItemInfo = oErrorType.GetProperty("Item", new Type[]{typeof(int)});
            object oErrorItem = oPropertyItemInfo.GetValue(oErrorObject, new object[]{0});

            Type oErrorItemType = oErrorItem.GetType();
            PropertyInfo oPropertyNumberInfo = oErrorItemType.GetProperty("Number");
            object oErrorItemNumberOject = oPropertyNumberInfo.GetValue(oErrorItem, null);

            // This cast throws if Number is not a boxed int. The caller's catch then falls back to
            // the message text.
            int oracleError = (int)oErrorItemNumberOject;

            // The number is padded to five digits with a trailing colon. For example, 1 becomes
            // "ORA-00001:" and 12154 becomes "ORA-12154:", which matches the padded literals in
            // GetObroViaErrorEnum.
            return "ORA-" + String.Format("{0:00000}:", oracleError);
        }
    }
}

using System;
using System.Data;
using System.Reflection;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ObroVia.Dbms.IbmDb2
{
	/// <summary>
	/// Exception class specialized for DB2
	/// </summary>
	internal class Db2Exception : ObroViaException
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public Db2Exception(ObroViaErrorEnum eError, string strMessage,string strSource,string strStackTrace)
			: base(eError, strMessage, strSource, strStackTrace)
		{
		}

		/// <summary>
		/// Analyze exception and raises exception with the most specific error code.
		/// </summary>
		/// <param name="eObroViaErrorEnum">Default error code.</param>
		/// <param name="oException">Internal exception.</param>
		//--------------------------------------------------------------------
		internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
		{
			Raise(eObroViaErrorEnum, oException, null, null);
		}
		/// <summary>
		/// Analyze exception and raises exception with the most specific error code.
		/// </summary>
		/// <param name="eObroViaErrorEnum">Default error code.</param>
		/// <param name="oException">Internal exception.</param>
		/// <param name="oCommand">Related command.</param>
		//--------------------------------------------------------------------
		internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDbCommand oCommand)
		{
			Raise(eObroViaErrorEnum, oException, null, oCommand);
		}

		/// <summary>
		/// Analyze exception and raises exception with the most specific error code.
		/// </summary>
		/// <param name="eObroViaErrorEnum">Default error code.</param>
		/// <param name="oException">Internal exception.</param>
		/// <param name="oCommand">Related command.</param>
		/// <param name="oConnection">Related connection.</param>
		//--------------------------------------------------------------------
		internal static void Raise(ObroViaErrorEnum eObroViaErrorEnum, Exception oException, IDorvolinConnection oConnection, IDbCommand oCommand)
		{
			// An exception that is already a ObroViaException is rethrown as is, so a nested
			// Raise keeps the first, more specific code instead of wrapping it again.
			if (oException is ObroViaException)
			{
				//Already raised 
				throw oException;
			}
			
			// The default code is used only when no SQL state below matches.
			ObroViaErrorEnum eMostSpecificObroViaErrorEnum = GetObroViaErrorEnum(oException, eObroViaErrorEnum);

			string strErrorMessage;
			strErrorMessage = BuildErrorMessage(eMostSpecificObroViaErrorEnum, oException, oConnection, oCommand);

			// Logging runs before the throw because nothing after the throw is reached.
			LogDeadlockError(oException, strErrorMessage);

			// Source and stack trace are copied from the inner exception, so the reported location
			// is the driver call, not this helper.
			throw new Db2Exception(eMostSpecificObroViaErrorEnum, strErrorMessage, oException.Source, oException.StackTrace);
		}

		//====================================================================
		internal static void RaiseIfNotNetworkIOError(ObroViaErrorEnum eObroViaErrorEnum, Exception oException)
		{
			// A network or I/O failure is swallowed here and the caller carries on; every other
			// code is raised.
			ObroViaErrorEnum eMostSpecificObroViaErrorEnum = GetObroViaErrorEnum(oException, eObroViaErrorEnum);
			if (eMostSpecificObroViaErrorEnum != ObroViaErrorEnum.OBROVIA_E_NETWORKIOERROR)
			{
				// The caller's default code is passed, and Raise maps the exception again to the
				// same specific code.
				Raise(eObroViaErrorEnum, oException);
			}
		}
		/// <summary>
		/// Maps the exception to the most specific error code.
		/// </summary>
		/// <param name="oException">Internal exception.</param>
		/// <param name="eDefaultError">Default error code.</param>
		/// <returns>Most specific error code.</returns>
		//--------------------------------------------------------------------
		private static ObroViaErrorEnum GetObroViaErrorEnum(Exception oException, ObroViaErrorEnum eDefaultError)
		{
			//generic handling
			string strErrorState;
			// The reflection fails when the exception has no Errors collection, no item 0 or no
			// SQLState, for example on a plain .NET exception; the message is then searched
			// instead.
			try
			{
				strErrorState = ReflectErrorString(oException);
			}
			catch
			{
				strErrorState = oException.Message;
			}

			// Order matters: each test returns on the first match, so the specific 23xxx states
			// here must come before the general "[23" test further down. Every state is searched
			// with a leading '[' so "[23505" matches only a state and not digits elsewhere in the
			// text.
			if (strErrorState.IndexOf("[23505") >= 0	/* SQLCODE -803, Duplicate key value error */
				|| strErrorState.IndexOf("[23515") >= 0
				|| strErrorState.IndexOf("[42614") >= 0
				|| strErrorState.IndexOf("[42701") >= 0
				|| strErrorState.IndexOf("[42707") >= 0
				|| strErrorState.IndexOf("[42709") >= 0
				|| strErrorState.IndexOf("[42710") >= 0
				|| strErrorState.IndexOf("[42711") >= 0
				|| strErrorState.IndexOf("[42712") >= 0
				|| strErrorState.IndexOf("[42723") >= 0
				|| strErrorState.IndexOf("[42725") >= 0
				|| strErrorState.IndexOf("[42726") >= 0
				|| strErrorState.IndexOf("[42732") >= 0
				|| strErrorState.IndexOf("[42733") >= 0
				|| strErrorState.IndexOf("[42734") >= 0
				|| strErrorState.IndexOf("[42738") >= 0
				|| strErrorState.IndexOf("[42889") >= 0
				|| strErrorState.IndexOf("[42891") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_DUPLICATE_PRIMARY_KEY;
			}
			if (strErrorState.IndexOf("[42981") >= 0
				|| strErrorState.IndexOf("[42992") >= 0
				|| strErrorState.IndexOf("[51021") >= 0
				|| strErrorState.IndexOf("[51009") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_INVALID_STATEMENT_PARAMETER;
			}

			if (strErrorState.IndexOf("[57033") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_TRANSACTION_FAILED;
			}

			// Any other class 23 state is an integrity violation; this test has to stay after the
			// duplicate key group.
			if(strErrorState.IndexOf("[23")>=0)
			{
				return ObroViaErrorEnum.OBROVIA_E_INTEGRITY_CONSTRAINT_VIOLATION; //general handling
			}			

			// 08001 is split by the message text: SQL30082N means a login failure, anything else
			// counts as a network error.
			if (strErrorState.IndexOf("[08001") >= 0   /* unable to establish SQL connection */)
			{
				// SQL30082N is the message when login to the database fails - most likely wrong user or password
				if (oException.Message.IndexOf("SQL30082N") >= 0 // Security processing failed with reason 24 ("USERNAME AND/OR PASSWORD INVALID").
					)
					return ObroViaErrorEnum.OBROVIA_E_DBLOGINFAILED;

				return ObroViaErrorEnum.OBROVIA_E_NETWORKIOERROR;
			}

			// Only SQL0952N under 57014 counts as a network error; any other 57014 falls through
			// to the later groups.
			if (strErrorState.IndexOf("[57014") >= 0)
			{
				// SQL0952N - Processing was cancelled because of an interrupt
				if (oException.Message.IndexOf("SQL0952N") >= 0)
					return ObroViaErrorEnum.OBROVIA_E_NETWORKIOERROR;
			}

			if (
				strErrorState.IndexOf("[08004") >= 0
				|| strErrorState.IndexOf("[0A001") >= 0
				|| strErrorState.IndexOf("[22503") >= 0
				|| strErrorState.IndexOf("[28000") >= 0
				|| strErrorState.IndexOf("[2E000") >= 0
				|| strErrorState.IndexOf("[38504") >= 0
				|| strErrorState.IndexOf("[40003") >= 0
				|| strErrorState.IndexOf("[42602") >= 0
				|| strErrorState.IndexOf("[42705") >= 0
				|| strErrorState.IndexOf("[51002") >= 0
				|| strErrorState.IndexOf("[55006") >= 0
				|| strErrorState.IndexOf("[55029") >= 0
				|| strErrorState.IndexOf("[55032") >= 0
				|| strErrorState.IndexOf("[58003") >= 0
				|| strErrorState.IndexOf("[58008") >= 0
				|| strErrorState.IndexOf("[58009") >= 0
				|| strErrorState.IndexOf("[58010") >= 0
				|| strErrorState.IndexOf("[58033") >= 0
			 )
			{
				return ObroViaErrorEnum.OBROVIA_E_NETWORKIOERROR;
			}

			if (strErrorState.IndexOf("[24507") >= 0
				|| strErrorState.IndexOf("[27000") >= 0)
			{
				return ObroViaErrorEnum.OBROVIA_E_QUERY_DESIDE_CONSISTENCY;
			}
			// "[425" is a prefix and matches every 425xx state. 42707 appears both in the
			// duplicate group and in the invalid query group, and only the first match is ever
			// returned.
			if (
				strErrorState.IndexOf("[425") >= 0
				|| strErrorState.IndexOf("[42807") >= 0
				|| strErrorState.IndexOf("[42829") >= 0
				|| strErrorState.IndexOf("[42832") >= 0
				|| strErrorState.IndexOf("[42917") >= 0
				|| strErrorState.IndexOf("[42944") >= 0
				|| strErrorState.IndexOf("[42968") >= 0
				)
			{

				return ObroViaErrorEnum.OBROVIA_E_ACCESS_DENIED;
			}
			if (strErrorState.IndexOf("[0E000") >= 0
				|| strErrorState.IndexOf("[20000") >= 0
				|| strErrorState.IndexOf("[26501") >= 0
				|| strErrorState.IndexOf("[42707") >= 0
				|| strErrorState.IndexOf("[42718") >= 0
				|| strErrorState.IndexOf("[42736") >= 0
				|| strErrorState.IndexOf("[42737") >= 0
				|| strErrorState.IndexOf("[42805") >= 0
				|| strErrorState.IndexOf("[42851") >= 0
				|| strErrorState.IndexOf("[42883") >= 0
				|| strErrorState.IndexOf("[42884") >= 0
				|| strErrorState.IndexOf("[56084") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_INVALID_QUERY;
			}
			if (strErrorState.IndexOf("[25000") >= 0
				|| strErrorState.IndexOf("[2D528") >= 0
				|| strErrorState.IndexOf("[2D529") >= 0
				|| strErrorState.IndexOf("[42970") >= 0
				|| strErrorState.IndexOf("[58028") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_INVALID_TRANSACTION_OPERATION;
			}
			if (strErrorState.IndexOf("[24504") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_CLOSED_RECORDSET;
			}
			if (strErrorState.IndexOf("[42827") >= 0
				|| strErrorState.IndexOf("[42808") >= 0
				|| strErrorState.IndexOf("[42828") >= 0
				|| strErrorState.IndexOf("[42912") >= 0
				|| strErrorState.IndexOf("[44000") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_QUERY_STATEMENT_IMMUTABILITY;
			}
			if (strErrorState.IndexOf("[22019") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_CANNOT_USE_SQLSERVER_OBJECTS;
			}
	
			if (strErrorState.IndexOf("[08002") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_GENERIC_SQL_CONNECTION_ERROR;
			}
			if (strErrorState.IndexOf("[08003") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_CONNECTION_NOT_FOUND;
			}
			if (
				strErrorState.IndexOf("[07005") >= 0
				|| strErrorState.IndexOf("[22006") >= 0
				|| strErrorState.IndexOf("[24501") >= 0
				|| strErrorState.IndexOf("[24513") >= 0
				|| strErrorState.IndexOf("[24514") >= 0
				|| strErrorState.IndexOf("[42872") >= 0
				|| strErrorState.IndexOf("[42873") >= 0
				|| strErrorState.IndexOf("[428D4") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_INVALID_STATEMENT_CURSOR_POSITION;
			}

			if (strErrorState.IndexOf("[42910") >= 0
				|| strErrorState.IndexOf("[42919") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_INVALID_STATEMENT_ROWSET;
			}

			if (strErrorState.IndexOf("[55005") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_INVALID_AUTH_TYPE;
			}
			if (strErrorState.IndexOf("[07002") >= 0
				|| strErrorState.IndexOf("[07006") >= 0
				|| strErrorState.IndexOf("[22001") >= 0
				|| strErrorState.IndexOf("[22003") >= 0
				|| strErrorState.IndexOf("[22012") >= 0
				|| strErrorState.IndexOf("[22023") >= 0
				|| strErrorState.IndexOf("[22024") >= 0
				|| strErrorState.IndexOf("[22504") >= 0
				|| strErrorState.IndexOf("[2F002") >= 0
				|| strErrorState.IndexOf("[2F003") >= 0
				|| strErrorState.IndexOf("[2F004") >= 0
				|| strErrorState.IndexOf("[2F005") >= 0
				|| strErrorState.IndexOf("[38002") >= 0
				|| strErrorState.IndexOf("[38003") >= 0
				|| strErrorState.IndexOf("[38004") >= 0
				|| strErrorState.IndexOf("[38501") >= 0
				|| strErrorState.IndexOf("[39001") >= 0
				|| strErrorState.IndexOf("[42629") >= 0
				|| strErrorState.IndexOf("[42845") >= 0
				|| strErrorState.IndexOf("[42866") >= 0
				|| strErrorState.IndexOf("[42879") >= 0
				|| strErrorState.IndexOf("[42885") >= 0
				|| strErrorState.IndexOf("[42886") >= 0
				|| strErrorState.IndexOf("[42895") >= 0
				|| strErrorState.IndexOf("[42904") >= 0
				|| strErrorState.IndexOf("[42985") >= 0
				|| strErrorState.IndexOf("[42987") >= 0
				)
			{
				return ObroViaErrorEnum.OBROVIA_E_INVALID_QUERY_DECLARATION;
			}

			return eDefaultError;
		}
		/// <summary>
		/// Generate error message from ObroViaErrorEnum
		/// </summary>
		/// <param name="eObroViaErrorEnum">error code.</param>
		/// <param name="oException">Internal exception.</param>
		/// <param name="oConnection">Related connection.</param>
		/// <param name="oCommand">Related command.</param>
		/// <returns>Generated message.</returns>
		//--------------------------------------------------------------------
		private static string BuildErrorMessage(ObroViaErrorEnum eObroViaErrorEnum, Exception oException,
			IDorvolinConnection oConnection, IDbCommand oCommand)
		{
			string strErrorMessage;

			// The message starts with the driver text, then the error code if it is a
			// DorvolinException, then the command text on a new line when a command was given.
			strErrorMessage = oException.Message;

			if (oException is DorvolinException)
			{
				strErrorMessage += " (" + ((DorvolinException)oException).Error.ToString() + ") ";
			}

			

			if (oCommand != null)
			{
				strErrorMessage += "\n(" + oCommand.CommandText + ")";
			}

			return strErrorMessage;
		}
		/// <summary>
		/// Placeholder for deadlock logging; does nothing.
		/// </summary>
		/// <param name="oException">Internal exception.</param>
		/// <param name="strMessage">Generated error message.</param>
		//--------------------------------------------------------------------
		private static void LogDeadlockError(Exception oException, string strMessage)
		{
		}
		/// <summary>
		/// Get the SQL state from a general .NET exception.
		/// </summary>
		/// <param name="oException">Internal exception.</param>
		/// <returns>Extracted SQL state, prefixed with '['.</returns>
		//--------------------------------------------------------------------
		private static string ReflectErrorString(Exception oException)
		{
			Type exceptionType = oException.GetType();
			// Each step throws on a missing property or a null value; GetObroViaErrorEnum catches
			// that and falls back to the message.
			PropertyInfo errorsPropInfo = exceptionType.GetProperty("Errors", new Type[] { });
			object errorsObject = errorsPropInfo.GetValue(oException, null);
			Type errorsObjectType = errorsObject.GetType();
			PropertyInfo oraErrorPropInfo = errorsObjectType.GetProperty("Item", new Type[] { typeof(int) });
			// Only the first error in the collection decides the code.
			object oraErrorObject = oraErrorPropInfo.GetValue(errorsObject, new object[] { 0 });
			Type oraErrorObjectType = oraErrorObject.GetType();
			PropertyInfo sqlStatePropInfo = oraErrorObjectType.GetProperty("SQLState");
			object sqlStateObject = sqlStatePropInfo.GetValue(oraErrorObject, null);
			string strErrorState = (string)sqlStateObject;
			// The '[' prefix lets the caller use the same "[state" patterns against this result as
			// against a message that holds states in brackets.
			strErrorState = "[" + strErrorState;
			return strErrorState;
		}

	}
}

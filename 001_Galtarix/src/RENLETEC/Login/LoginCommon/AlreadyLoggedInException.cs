/*
 * Login failure raised when the user is already logged in; the base class supplies error code 212.
 */
using System;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public class AlreadyLoggedInException : LoginServerException
	{
		public AlreadyLoggedInException(object oSource) : base(oSource, LoginServerException.LoginServerExceptionErrorsENUM.AlreadyLoggedin)
		{
		}
	}
}

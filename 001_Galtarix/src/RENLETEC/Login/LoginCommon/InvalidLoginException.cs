/*
 * Login failure for bad credentials, reported with code 211 and its resource text by the base.
 */
using System;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public class InvalidLoginException : LoginServerException
	{
		public InvalidLoginException(object oSource) : base(oSource, LoginServerException.LoginServerExceptionErrorsENUM.InvalidLogin)
		{
		}
	}
}

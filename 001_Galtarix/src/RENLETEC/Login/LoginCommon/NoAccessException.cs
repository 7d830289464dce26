/*
 * Login failure for a user who may not run the requested module, carrying code 214 and its
 * message.
 */
using System;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public class NoAccessException : LoginServerException
	{
		public NoAccessException(object oSource) : base(oSource, LoginServerException.LoginServerExceptionErrorsENUM.NoAccess)
		{
		}
	}
}

/*
 * Login failure carrying code 215; the base constructor looks up its message text by that code.
 */
using System;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public class TimedOutException : LoginServerException
	{
		public TimedOutException(object oSource) : base(oSource, LoginServerException.LoginServerExceptionErrorsENUM.Timedout)
		{
		}
	}
}

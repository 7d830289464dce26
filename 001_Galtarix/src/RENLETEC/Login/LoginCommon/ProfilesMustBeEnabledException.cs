/*
 * Login failure carrying code 300; the shared base constructor supplies its message text from
 * resources.
 */
using System;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public class ProfilesMustBeEnabledException : LoginServerException
	{
		public ProfilesMustBeEnabledException(object oSource) : base(oSource, LoginServerException.LoginServerExceptionErrorsENUM.ProfilesMustBeEnabled)
		{
		}
	}
}

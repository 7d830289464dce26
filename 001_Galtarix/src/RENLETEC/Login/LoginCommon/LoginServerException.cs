using System;
using Galtarix.RENLETEC.Error;
using Galtarix.RENLETEC.Log;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public abstract class LoginServerException : DorvolinException
	{
		/// <summary>
		/// Nonspecific login failure, including bad password, inactive account.
		/// </summary>
		public enum LoginServerExceptionErrorsENUM
		{
			InvalidLogin = 211,
			/// <summary>
			/// The given User ID is already logged into Ascent Capture. (KLogin uses this error when a user tries to log in with CLogin
			/// and that user name is already logged in with KLogin)
			/// </summary>
			AlreadyLoggedin = 212,
			NoAccess = 214,
			Timedout = 215,
			/// <summary>
			/// The KLogin module was unable to open its associated BatchCat.
			/// </summary>
			BatchCatchNotFound = 216,
			/// <summary>
			/// Profiles must be enabled in order to use methods relating to profiles. 
			/// </summary>
			ProfilesMustBeEnabled = 300
		}

		public LoginServerException(object oSource, LoginServerExceptionErrorsENUM eError) : base(LoginServerExceptionRes.cm_strModuleID, oSource, (int) eError, new LoginServerExceptionRes().GetString((int)eError), null)
		{
		}
	}
}

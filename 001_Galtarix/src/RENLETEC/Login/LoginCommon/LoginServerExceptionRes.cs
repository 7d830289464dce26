/*
 * Resource lookup for login error messages: the base resolves message text by error code, and the
 * module ID tags each login exception.
 */
using System;
using Galtarix.RENLETEC.Error;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	internal class LoginServerExceptionRes : DorvolinResourceManager
	{
		internal static string cm_strModuleID = "Galtarix.RENLETEC.Login.LoginCommon";

		public LoginServerExceptionRes() : base("Galtarix.RENLETEC.Login.LoginCommon.LoginServerExceptionRes")
		{
		}
	}
}

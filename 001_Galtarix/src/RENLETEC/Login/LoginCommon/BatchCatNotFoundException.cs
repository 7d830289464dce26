/*
 * Login failure for a missing BatchCat; the base constructor attaches code 216 and the matching
 * resource message.
 */
using Galtarix.RENLETEC.Error;
using System;

namespace Galtarix.RENLETEC.Login.LoginCommon
{
	[Serializable()]
	[System.CLSCompliant(true)]
	public class BatchCatNotFoundException : LoginServerException
	{
		public BatchCatNotFoundException(object oSource) : base(oSource, LoginServerException.LoginServerExceptionErrorsENUM.BatchCatchNotFound)
		{
		}
	}
}

using System;

namespace Galtarix.AscentCapture.ReportViewer
{
	/// <summary>
	/// Summary description for DbmsException.
	/// </summary>
	public class DbmsException : Exception
	{
		/// <summary>
		/// Carries only a message, with no inner exception.
		/// </summary>
		public DbmsException(string strError) : base(strError)
			{
			}
	}
}

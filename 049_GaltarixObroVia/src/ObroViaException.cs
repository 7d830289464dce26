using System;
using System.Runtime.InteropServices;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Error of the database layer. Error holds the ObroViaErrorEnum code; ErrorCode the same code
	/// as an HRESULT (FACILITY_ITF), as COM clients see it.
	/// </summary>
	[Serializable]
	public class ObroViaException : DorvolinException
	{
		private const int cm_nFacilityItf = unchecked((int)0x80040000);
		private readonly string m_strStackTrace;

		public ObroViaException(ObroViaErrorEnum eError, string strMessage, string strSource, string strStackTrace)
			: base("ObroVia", null, (int)eError, string.IsNullOrEmpty(strMessage) ? eError.ToString() : strMessage, null)
		{
			Source = strSource;
			m_strStackTrace = strStackTrace;
			HResult = cm_nFacilityItf | (int)eError;
		}

		public ObroViaErrorEnum ObroViaError
		{
			get { return (ObroViaErrorEnum)Error; }
		}

		public int ErrorCode
		{
			get { return HResult; }
		}

		public override string StackTrace
		{
			get { return m_strStackTrace ?? base.StackTrace; }
		}

		internal static void Raise(ObroViaErrorEnum eError)
		{
			throw new ObroViaException(eError, null, "ObroVia", Environment.StackTrace);
		}

		internal static void Raise(ObroViaErrorEnum eError, string strDescription)
		{
			throw new ObroViaException(eError, strDescription, "ObroVia", Environment.StackTrace);
		}

		/// <summary>
		/// An ObroViaException passes unchanged; any other exception is wrapped with its message.
		/// </summary>
		internal static void Raise(ObroViaErrorEnum eError, Exception oException)
		{
			if (oException is ObroViaException)
			{
				throw oException;
			}
			throw new ObroViaException(eError, oException.Message, oException.Source, oException.StackTrace);
		}
	}
}

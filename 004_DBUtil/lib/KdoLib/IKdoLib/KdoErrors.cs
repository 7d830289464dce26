using System;
using System.Runtime.InteropServices;

namespace Galtarix.IKdoLib
{
	/// <summary>
	/// The library's errors reach its callers as COMException with a FACILITY_ITF code, as the
	/// callers expect (they compare the low word: 4015 the database exists already, 122 canceled).
	/// </summary>
	public static class KdoErrors
	{
		public const int DatabaseExists = 4015;
		public const int NotOpen = 4001;
		public const int NotInsertable = 4002;
		public const int General = 4058;
		public const int Locked = 4010;
		public const int UserCanceled = 122;

		public static COMException Create(int nCode, string strMessage, Exception oInner = null)
		{
			return new COMException(strMessage, unchecked((int)0x80040000) | nCode);
		}

		/// <summary>Runs the action; an error of the layer below comes out as COMException.</summary>
		internal static T Wrap<T>(Func<T> oAction)
		{
			try
			{
				return oAction();
			}
			catch (COMException)
			{
				throw;
			}
			catch (Exception oException) when (!(oException is OperationCanceledException))
			{
				throw Create(General, oException.Message, oException);
			}
		}

		internal static void Wrap(Action oAction)
		{
			Wrap<object>(() => { oAction(); return null; });
		}
	}
}

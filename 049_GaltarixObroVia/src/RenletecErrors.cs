namespace Galtarix.RENLETEC.Exception
{
	/// <summary>
	/// Texts of provider errors that carry no error number.
	/// </summary>
	internal static class Errors
	{
		/// <summary>The ODP.NET message when no pooled connection frees up in time.</summary>
		internal const string OracleConnectionRequestTimeout = "Connection request timed out";
	}
}

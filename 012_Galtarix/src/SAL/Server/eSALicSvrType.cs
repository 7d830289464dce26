namespace Galtarix.SAL.Server
{
	/// <summary>
	/// Whether the license server serves only its own machine or also remote sites.
	/// </summary>
	public enum eSALicSvrType
	{
		STANDALONE,

		ALLOWREMOTE,

		eSALicSvrStandalone = STANDALONE,

		eSALicSvrVirtual = ALLOWREMOTE,
	}

	public enum eSALLicSvrWcfType
	{
		// Host legacy, published as SDK (.NET Remoting protocol)
		LEGACYONLY,
		// Host both, SDK and WCF
		BOTH,
		// Host standalone, publish as WCF only
		WCFONLY,

		eSALLicSvrLocalOnly = LEGACYONLY,

		eSALLicSvrWcfBoth = BOTH,

		eSALLicSvrWcfOnly = WCFONLY
	}
}

using System;
using Galtarix.RENLETEC.Xml;

namespace Galtarix.Capture.ReportingCom
{
    /// <summary>
	/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
	/// determines whether to call the interface or not
	/// </summary>
	internal class Settings
	{
		/// <summary>
		/// Cached for the life of the process once loaded. Later configuration edits are not seen.
		/// </summary>
		private static DataElement sm_oRootElement = null;
		/// <summary>
		/// Null when the configuration has no Reporting element, or when loading failed before it
		/// was found.
		/// </summary>
		private static DataElement sm_oReportingElement = null;
		/// <summary>
		/// Implicitly initalized static constructor required for thread safety
		/// See: http://msdn.microsoft.com/en-us/library/4t65z69x.aspx
		/// </summary>
		static Settings() { }

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		static private void Initialize()
		{
			// Called on every ReportingEnabled check. It does real work only while the root
			// element is still null.
			try
			{
				if (sm_oRootElement == null)
				{
					// The configuration is read from the server and local paths supplied by the
					// host configuration.
					Galtarix.ACConfiguration.IACConfig poConfig = new Galtarix.ACConfiguration.ACConfig();
					poConfig.Initialize(RENLETEC.Configuration.AscentInfo.ServerPath, RENLETEC.Configuration.AscentInfo.LocalPath);

					sm_oRootElement = new DataElement();
					// If this throws, the root element is already set, so later calls skip loading
					// and reporting stays off.
					sm_oRootElement.SetXmlString(poConfig.Read());

					sm_oReportingElement = sm_oRootElement.FindChildElementByName("Reporting");
				}
			}
			catch (Exception)
			{
				// Try to catch possible init errors. Reporting will then be impossible
			}
		}

		/// <summary>
		/// This is a wrapper for Reporting Layer .NET component.  It contains logic that
		/// determines whether to call the interface or not
		/// </summary>
		/// <returns></returns>
		static public bool ReportingEnabled()
		{
			// Any failure or missing setting leaves reporting disabled.
			bool bEnabled = false;

			Initialize();

			if (sm_oReportingElement != null && !sm_oReportingElement.IsNull()) 
			{
				// A missing Enable attribute defaults to "0", which means off.
				var sEnabled = sm_oReportingElement.GetStringAttribute("Enable", "0");
				// Only the exact value "1", after trimming, enables reporting. "true" or "yes"
				// count as off.
				bEnabled = string.Compare("1", sEnabled.Trim()) == 0;
			}

			return bEnabled;
		}
	}
}

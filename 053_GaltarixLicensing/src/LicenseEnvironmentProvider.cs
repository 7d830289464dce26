namespace Galtarix.Licensing
{
	internal class LicenseEnvironmentProvider
	{
		private static ILicensingSettings _instance;

		/// <summary>
		/// 	Gets the configured environment, or a default one when none was set.
		/// </summary>
		public static ILicensingSettings GetEnvironment()
		{
			// Without a configured instance a new default is built on every call, not cached.
			return _instance ?? new TotalAgilityLicenseInfo();
		}

		public static void SetEnvironment(ILicensingSettings value)
		{
			// Not synchronized; readers on other threads may see the previous value.
			_instance = value;
		}

		public static bool IsEnvironmentSet()
		{
			return (_instance != null);
		}
	}
}

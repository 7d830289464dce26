using System;
using Galtarix.RENLETEC.ACLicClnt;

namespace Galtarix.IKdoLib
{
	/// <summary>Asks the licence server (through its client, part 014) whether a feature is licensed; no answer is a no.</summary>
	public static class KdoLicence
	{
		/// <summary>The enterprise feature that a move to a database of the customer's own needs.</summary>
		public const int EnterpriseFeature = 15;

		public static bool HasFeature(int nFeatureID)
		{
			LicClientConnection oClient = new LicClientConnection();
			try
			{
				oClient.InitWithName("DBUtil");
				return oClient.HasLicense(nFeatureID);
			}
			catch (LicClientException)
			{
				return false;
			}
			finally
			{
				oClient.Dispose();
			}
		}

		/// <summary>The refusal that a move without the enterprise licence ends with.</summary>
		public static LicClientException Refusal()
		{
			return new LicClientException(EnterpriseFeature, "The enterprise license is required to move the database.", null);
		}
	}
}

/*
 * Pairs a license's activation data with its usage details as a serializable data contract; the
 * subclass below adds a separate list of usage records.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Galtarix.Licensing.SharedData
{
	[DataContract]
	internal class TenantLicenseData
	{
		[DataMember]
		public LicenseActivationData ActivationData { get; set; }

		[DataMember]
		public LicenseUsageDetailCollection UsageData { get; set; }
	}
}

namespace Galtarix.Licensing
{
	internal class TenantUsageLicenseData : SharedData.TenantLicenseData
	{
		/// <summary>
		/// Not a data member; the setter keeps the caller's list itself, not a copy.
		/// </summary>
		private List<KeyValuePair<int, long>> _usageRecords;

		public List<KeyValuePair<int, long>> GetUsageRecords()
		{
			return _usageRecords;
		}

		public void SetUsageRecords(List<KeyValuePair<int, long>> usageRecords)
		{
			_usageRecords = usageRecords;
		}
	}
}

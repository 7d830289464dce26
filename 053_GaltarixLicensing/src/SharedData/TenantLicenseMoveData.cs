/*
 * Carries a data payload and a checksum as two byte arrays in a data contract.
 */
using System.Runtime.Serialization;

namespace Galtarix.Licensing.SharedData
{
	[DataContract]
	internal class TenantLicenseMoveData
	{
		[DataMember]
		public byte[] CheckSum { get; set; }

		[DataMember]
		public byte[] Data { get; set; }
	}
}

/*
 * Adds reservation data to SALicenseInfoExt: an array of reserved features and a reserve ID. All
 * other arguments pass unchanged to the base constructor. SALicReserveFeature is one reserved
 * entry, holding an expiry date and a current count. Both classes assign their properties only in
 * the constructor or through deserialization.
 */
using System;
using ACLicInf;
using System.Runtime.Serialization;

namespace Galtarix.SAL.Inf
{
    [Serializable]
    [DataContract(Namespace = "http://Galtarix.SAL.Server/KnownTypes/1.0")]
    [System.Reflection.Obfuscation(Exclude = true)]
    public class SALicenseInfoExtV2 : SALicenseInfoExt, ILicenseInfoExtV2
    {
        public SALicenseInfoExtV2(int id, string name, int featureCountMax, int periodicVolumeTime,
            int periodicVolumeMax, int absoluteVolumeMax, DateTime expires, int featureCountCurrent,
            int periodicVolumeCurrent, DateTime periodStart, int absoluteVolumeCurrent, bool bSystemLicense,
            int nonExpirableAbsoluteVolumeMax,
            int nonExpirableAbsoluteVolumeCurrent,
                IExpirableVolume[] arr, IReserveFeature[] reserveFeatures, int reserveId)
            : base(id, name, featureCountMax, periodicVolumeTime,
             periodicVolumeMax, absoluteVolumeMax, expires, featureCountCurrent,
             periodicVolumeCurrent, periodStart, absoluteVolumeCurrent, bSystemLicense, nonExpirableAbsoluteVolumeMax, nonExpirableAbsoluteVolumeCurrent, arr)
        {
            ReserveFeatures = reserveFeatures;
            ReserveId = reserveId;
        }
        /// <summary>
        /// The auto-property's private setter is enough for the DataContract serializer to restore
        /// it. The element name defaults to "ReserveFeatures", and interface-typed elements need
        /// their concrete types made known to the serializer.
        /// </summary>
        [DataMember]
        public IReserveFeature[] ReserveFeatures { get; private set; }
        [DataMember(Name = "ReserveId")]
        public int ReserveId { get; private set; }
    }

    [Serializable]
    [DataContract(Namespace = "http://Galtarix.SAL.Server/KnownTypes/1.0")]
    [System.Reflection.Obfuscation(Exclude = true)]
    public class SALicReserveFeature : IReserveFeature
    {
        public SALicReserveFeature(DateTime dtExpires, int featureCountCurrent)
        {
            Expires = dtExpires;
            FeatureCountCurrent = featureCountCurrent;
        }

        [DataMember]
        public DateTime Expires { get; private set; }

        /// <summary>
        /// Declared as long although the constructor takes an int, so the value is widened on
        /// assignment.
        /// </summary>
        [DataMember]
        public long FeatureCountCurrent { get; private set; }
    }
}

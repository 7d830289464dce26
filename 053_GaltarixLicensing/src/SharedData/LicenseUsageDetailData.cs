/*
 * Describes one usage line of a volume license (absolute, periodic or expiring) for a system
 * activation, with every property set only by a constructor. Its identity is the Key string built
 * from activation id, license id, volume type and expiration date. ToString extends Key with
 * PeriodStart and UsageCount, and Equals compares those strings, while GetHashCode uses Key alone.
 * GetPossibleDetailLines turns a VolumeLicense into template lines that have zero usage, empty ids
 * and DateTime.MinValue as Updated.
 */
using System;
using System.Linq;
using System.Runtime.Serialization;
using Galtarix.Licensing.Activation.LicenseTypes;

namespace Galtarix.Licensing.SharedData
{
    [DataContract]
    partial class LicenseUsageDetailData : IComparable<LicenseUsageDetailData>
    {
        [DataMember]
        public Guid UniqueId { get; private set; }

        [DataMember]
        public Guid SystemActivationId { get; private set; }

        [DataMember]
        public int LicenseId { get; private set; }

        [DataMember]
        public VolumeType VolumeType { get; private set; }

        [DataMember]
        public DateTime? ExpirationDate { get; private set; }

        [DataMember]
        public Int64 UsageCount { get; private set; }

        [DataMember]
        public DateTime? PeriodStart { get; private set; }

        [DataMember]
        public DateTime Updated { get; private set; }

        [DataMember]
        public Guid Version { get; private set; }

        [DataMember]
        public Int64 MaxUsage { get; private set; }

        [DataMember]
        public VolumeLicense.PeriodEnum PeriodTime { get; private set; }

        internal LicenseUsageDetailData(Guid uniqueId, Guid systemActivationId, int licenseId, VolumeType volumeType, DateTime? expirationDate, Int64 usageCount, DateTime? periodStart, DateTime updated, Guid version, Int64 maxUsage, VolumeLicense.PeriodEnum periodTime)
        {
            UniqueId = uniqueId;
            SystemActivationId = systemActivationId;
            LicenseId = licenseId;
            VolumeType = volumeType;
            ExpirationDate = expirationDate;
            UsageCount = usageCount;
            PeriodStart = periodStart;
            Updated = updated;
            Version = version;
            MaxUsage = maxUsage;
            PeriodTime = periodTime;
        }

        /// <summary>
        /// Template constructor: UniqueId and Version are Guid.Empty, UsageCount is 0 and Updated
        /// is DateTime.MinValue, so callers must supply real values when they build a tracked line.
        /// </summary>
        private LicenseUsageDetailData(Guid systemActivationId, int licenseId, VolumeType volumeType, DateTime? expirationDate, Int64 maxUsage, VolumeLicense.PeriodEnum periodTime, DateTime? periodStart)
            : this(Guid.Empty, systemActivationId, licenseId, volumeType, expirationDate, 0, periodStart, DateTime.MinValue, Guid.Empty, maxUsage, periodTime)
        {
        }

        internal static LicenseUsageDetailCollection GetPossibleDetailLines(Guid systemActivationId, DateTime dbServerDateTime, VolumeLicense licenseType)
        {
            LicenseUsageDetailCollection aol = new LicenseUsageDetailCollection();
            // An absolute line is produced only when the license has a positive absolute maximum.
            if (licenseType.AbsoluteVolumeMax > 0)
            {
                aol.Add(new LicenseUsageDetailData(systemActivationId, licenseType.LicenseID, VolumeType.Absolute, null, licenseType.AbsoluteVolumeMax, VolumeLicense.PeriodEnum.Unknown, null));
            }
            // Only Monthly and Weekly periods produce a periodic line; its ExpirationDate is the
            // period end and its PeriodStart the period start, both computed from the database
            // server time.
            if (licenseType.PeriodicVolumeTime == VolumeLicense.PeriodEnum.Monthly ||
                licenseType.PeriodicVolumeTime == VolumeLicense.PeriodEnum.Weekly)
            {
                aol.Add(new LicenseUsageDetailData(systemActivationId, licenseType.LicenseID, VolumeType.Periodic, licenseType.PeriodExpiration(dbServerDateTime), licenseType.PeriodicVolumeMax, licenseType.PeriodicVolumeTime, licenseType.PeriodStart(dbServerDateTime)));
            }
            // Adds one expiring line per non-expired volume, using the entry Key as expiration
            // date and the entry Value as maximum usage.
            aol.AddRange(
                from expirableVolume in licenseType.GetNonExpiredVolumes(dbServerDateTime)
                select new LicenseUsageDetailData(systemActivationId, licenseType.LicenseID, VolumeType.Expiring, expirableVolume.Key, expirableVolume.Value, VolumeLicense.PeriodEnum.Unknown, null));
            return aol;
        }

        /// <summary>
        /// A null ExpirationDate formats as empty text and adds NULL, so an absolute line for
        /// license 5 gives "&lt;id&gt;_5_Absolute__NULL", while a dated line ends with the
        /// culture-formatted date and a trailing underscore.
        /// </summary>
        public string Key
        {
            get
            {
                return
                    string.Format("{0}_{1}_{2}_{3}_{4}", SystemActivationId, LicenseId, VolumeType, ExpirationDate, ExpirationDate == null ? "NULL" : "");
            }
        }

        /// <summary>
        /// The hash uses Key only, leaving out PeriodStart and UsageCount, so lines for the same
        /// volume with different counts share a hash bucket.
        /// </summary>
        public override int GetHashCode()
        {
            string key = Key;
            return key.GetHashCode();
        }

        /// <summary>
        /// Equality compares the ToString text, so UniqueId, Version, Updated, MaxUsage and
        /// PeriodTime play no part; two lines are equal only when Key, PeriodStart and UsageCount
        /// format alike.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null || this.GetType() != obj.GetType()) return false;
            LicenseUsageDetailData detailData = obj as LicenseUsageDetailData;
            if (detailData == null) return false;
            return ToString().Equals(detailData.ToString());
        }

        /// <summary>
        /// Unequal lines are ordered only by an ordinal comparison of TypeSortValue, so unequal
        /// lines that share a TypeSortValue also return 0.
        /// </summary>
        public int CompareTo(LicenseUsageDetailData other)
        {
            if (other == null) return 1;
            if (Equals(other)) return 0;

            return String.Compare(TypeSortValue, other.TypeSortValue, StringComparison.Ordinal);
        }

        /// <summary>
        /// Sealed because Equals depends on this format; with a null PeriodStart and a count of 42
        /// the result is Key followed by "__NULL=42".
        /// </summary>
        public sealed override string ToString()
        {
            return
                string.Format(
                    "{0}_{1}_{2}={3}",
                    Key, PeriodStart, (PeriodStart == null) ? "NULL" : "",
                    UsageCount);
        }
    }
}

/*
 * Holds a read-only snapshot of one license's limits and usage, filled by a single constructor
 * call and exposed through ILicenseInfo2. The constructor derives the absolute volume totals by
 * adding every expirable volume to the non-expirable base. GetAvailableVolume then combines those
 * totals with the periodic allowance. Instances sort by ID.
 */
using System;
using System.Linq;
using Galtarix.Licensing.Activation;
using ACLicInf;

using Galtarix.Licensing.Activation.LicenseTypes;

namespace Galtarix.Licensing {
  internal class LicenseInfo: ILicenseInfo2, IComparable<LicenseInfo> {
    private readonly bool isVolumeLicense;
    private readonly bool isFeatureLicense;
    private readonly bool isSystemLicense;

    /// <summary>
    /// A negative maximum or usage counts as not set. The NonExpirable values are clamped to 0 only
    /// for volume licenses, while the Absolute totals always start from the clamped base and add
    /// the expirable volumes.
    /// </summary>
    internal LicenseInfo( int id, string name, long featureCountMax, VolumeLicense.PeriodEnum periodTime, long periodicVolumeMax, DateTime expires,
      long featureCountCurrent, long periodicVolumeCurrent, DateTime periodStart, bool isVolume, bool isFeature, bool isSystem,
      long absoluteVolumeMax, long absoluteVolumeCurrent, IExpirableVolume2[] expirableVolumes, IReserveFeature[] reserveFeatures, int reserveId ) {
      this.ID = id;
      this.Name = name;
      this.FeatureCountMax = featureCountMax;
      this.PeriodicVolumeTime = (long)periodTime;
      this.PeriodicVolumeMax = periodicVolumeMax;
      this.Expires = expires;
      this.FeatureCountCurrent = featureCountCurrent;
      this.PeriodicVolumeCurrent = periodicVolumeCurrent;
      this.PeriodStart = periodStart;
      isVolumeLicense = isVolume;
      isFeatureLicense = isFeature;
      isSystemLicense = isSystem;
      this.NonExpirableAbsoluteVolumeMax = isVolume ? Math.Max( 0, absoluteVolumeMax ) : absoluteVolumeMax;
      this.NonExpirableAbsoluteVolumeCurrent = isVolume ? Math.Max( 0, absoluteVolumeCurrent ) : absoluteVolumeCurrent;
      ExpirableVolumes = expirableVolumes;
      ReserveFeatures = reserveFeatures;
      ReserveId = reserveId;
      // Example: a base of -1 with expirable maxima 100 and 50 gives 0 + 150 = 150; a base of -1
      // with no expirable volumes gives -1; a base of 20 with those two volumes gives 170.
      this.AbsoluteVolumeMax = ( absoluteVolumeMax >= 0 || expirableVolumes.Length > 0 ) ? ExpirableVolumes.Aggregate( Math.Max( 0, absoluteVolumeMax ), ( i, l ) => i + l.VolumeMax ) : -1;
      this.AbsoluteVolumeCurrent = ( absoluteVolumeCurrent >= 0 || expirableVolumes.Length > 0 ) ? ExpirableVolumes.Aggregate( Math.Max( 0, absoluteVolumeCurrent ), ( i, l ) => i + l.VolumeCurrent ) : -1;
    }

#region ILicenseInfo2 implementation

    public int ID { get; private set; }

    public string Name { get; private set; }

    public long FeatureCountMax { get; private set; }

    public long PeriodicVolumeTime { get; private set; }

    public long PeriodicVolumeMax { get; private set; }

    public DateTime Expires { get; private set; }

    public long FeatureCountCurrent { get; private set; }

    public long PeriodicVolumeCurrent { get; private set; }

    public DateTime PeriodStart { get; private set; }

    public int ReserveId { get; private set; }

    public bool IsVolumeLicense() {
      return isVolumeLicense;
    }

    public bool IsFeatureLicense() {
      return isFeatureLicense;
    }

    public long AbsoluteVolumeMax { get; private set; }

    public long AbsoluteVolumeCurrent { get; private set; }

    /// <summary>
    /// Returns -1 only when both the periodic and the absolute maximum are negative. Otherwise each
    /// non-negative limit adds its remaining amount, with negative usage counted as 0. For example,
    /// periodic 100 with 30 used plus absolute 150 with 200 used gives 70 + (-50) = 20, so the
    /// result can be negative.
    /// </summary>
    public long GetAvailableVolume() {
      if( PeriodicVolumeMax < 0 && AbsoluteVolumeMax < 0 ) {
        return -1;
      }

      long availableVolume = 0;

      if (PeriodicVolumeMax >= 0) {
        availableVolume = PeriodicVolumeMax - Math.Max(0, PeriodicVolumeCurrent);
      }

      if (AbsoluteVolumeMax >= 0) {
        availableVolume = availableVolume + (AbsoluteVolumeMax - Math.Max(0, AbsoluteVolumeCurrent));
      }
      return availableVolume;
    }

    public bool IsSystemLicense() {
      return isSystemLicense;
    }

    public long NonExpirableAbsoluteVolumeMax { get; private set; }

    public long NonExpirableAbsoluteVolumeCurrent { get; private set; }

    public IExpirableVolume2[] ExpirableVolumes { get; private set; }

    public IReserveFeature[] ReserveFeatures { get; private set; }
#endregion

#region IComparable<LicenseInfo> implementation

    /// <summary>
    /// Orders by ID alone, so two licenses with equal IDs compare as equal whatever their other
    /// values.
    /// </summary>
    public int CompareTo( LicenseInfo other ) {
      return this.ID.CompareTo( other.ID );
    }
#endregion
  }
}

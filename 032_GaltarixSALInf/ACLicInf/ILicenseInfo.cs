using System;

namespace ACLicInf
{
    /// <summary>Limits and usage of one licence. A negative maximum means that limit does not apply.</summary>
    public interface ILicenseInfo
    {
        int ID { get; }
        string Name { get; }
        int FeatureCountMax { get; }
        int PeriodicVolumeTime { get; }
        int PeriodicVolumeMax { get; }
        int AbsoluteVolumeMax { get; }
        DateTime Expires { get; }
        int FeatureCountCurrent { get; }
        int PeriodicVolumeCurrent { get; }
        DateTime PeriodStart { get; }
        int AbsoluteVolumeCurrent { get; }
    }
}

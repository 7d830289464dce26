// Stands in for the licence engine's licence record (SALicImpLib). The stand-in grants no licence, so it never hands one out.
using System;

namespace Galtarix.SAL.SALicImpLib
{
    public interface CLicenseInfoImp
    {
        int ID { get; }
        string Name { get; }
        int FeatureCountMax { get; }
        int FeatureCountCurrent { get; }
        int PeriodicVolumeTime { get; }
        int PeriodicVolumeMax { get; }
        int PeriodicVolumeCurrent { get; }
        DateTime PeriodStart { get; }
        int AbsoluteVolumeMax { get; }
        int AbsoluteVolumeCurrent { get; }
        int NonExpirableAbsoluteVolumeMax { get; }
        int NonExpirableAbsoluteVolumeCurrent { get; }
        DateTime Expires { get; }
        bool SystemLicense { get; }
        int GetExpirableVolumeCount();
        dynamic GetExpirableVolumeFromIndex(int nIndex);
        int GetReserveFeatureCount();
        CReserveFeatureImp GetReserveFeatureFromIndex(int nIndex);
        int GetReserveId();
    }
}

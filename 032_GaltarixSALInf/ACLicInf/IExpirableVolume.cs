using System;

namespace ACLicInf
{
    /// <summary>One block of volume with its own expiry date.</summary>
    public interface IExpirableVolume
    {
        int VolumeMax { get; }
        DateTime Expires { get; }
        int VolumeCurrent { get; }
    }
}

using System;

namespace ACLicInf
{
    /// <summary>A reserved feature count and the date its reservation expires.</summary>
    public interface IReserveFeature
    {
        DateTime Expires { get; }
        long FeatureCountCurrent { get; }
    }
}

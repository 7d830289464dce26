namespace ACLicInf
{
    /// <summary>Adds volume that never expires and volumes with their own expiry date.</summary>
    public interface ILicenseInfoExt : ILicenseInfo
    {
        int NonExpirableAbsoluteVolumeMax { get; }
        int NonExpirableAbsoluteVolumeCurrent { get; }
        IExpirableVolume[] ExpirableVolumes { get; }
    }
}

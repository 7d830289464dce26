namespace ACLicInf
{
    /// <summary>Adds feature reservations and the reservation ID.</summary>
    public interface ILicenseInfoExtV2 : ILicenseInfoExt
    {
        IReserveFeature[] ReserveFeatures { get; }
        int ReserveId { get; }
    }
}

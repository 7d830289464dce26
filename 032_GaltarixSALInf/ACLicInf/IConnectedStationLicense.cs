namespace ACLicInf
{
    /// <summary>One licence held by a station connected to the licence server.</summary>
    public interface IConnectedStationLicense
    {
        string Station { get; }
        int LicenseId { get; }
        string LicenseName { get; }
        long Units { get; }
        ConnectedStationType Type { get; }
    }
}

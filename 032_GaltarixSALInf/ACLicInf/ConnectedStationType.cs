namespace ACLicInf
{
    /// <summary>How a connected station holds its licences: shared (clustered), one per feature, or as a V9 remote client.</summary>
    public enum ConnectedStationType
    {
        CLUSTERED,
        UNCLUSTERED,
        V9
    }
}

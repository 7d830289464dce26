// Stand-in for the licensing administration library KAdminServices (native, not available): its OEM states.
namespace Galtarix.GaltarixLicensing.KLC
{
    /// <summary>Whether the product is installed for an OEM, and whether as an upgrade.</summary>
    public enum OEMState
    {
        NotOEM = 0,
        OEM = 1,
        OEMUpgrade = 2
    }
}

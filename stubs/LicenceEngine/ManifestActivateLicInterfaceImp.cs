// Stands in for the licence engine's activation context (SALicImpLib). Without COM there is nothing to activate.
namespace Galtarix.SAL.SALicImpLib
{
    public class ManifestActivateLicInterfaceImp
    {
        public void Dispose()
        {
        }
    }
}

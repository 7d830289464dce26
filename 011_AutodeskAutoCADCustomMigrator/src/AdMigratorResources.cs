using System.Resources;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// The migrator's localized strings (AdMigratorResources.resx), looked up by key.
    /// </summary>
    internal class AdMigratorResources : ResourceManager
    {
        public AdMigratorResources() : base(typeof(AdMigratorResources).FullName, typeof(AdMigratorResources).Assembly)
        {
        }
    }
}

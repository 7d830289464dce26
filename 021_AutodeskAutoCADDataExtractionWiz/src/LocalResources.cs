using System.Resources;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// The wizard's texts (LocalResources.resx), read in the current UI culture.
    /// </summary>
    internal class LocalResources
    {
        private static ResourceManager rm_;

        public static string GetString(string name)
        {
            if (rm_ == null)
                rm_ = new ResourceManager(typeof(LocalResources));

            return rm_.GetString(name);
        }
    }
}

/*
 * Looks up localized strings by name through one ResourceManager, which is created on the first
 * request and then reused.
 */
using System.Resources;

namespace Autodesk.AutoCAD.LayerTools
{
    public class LocalResources
    {
        static private ResourceManager rm_ = null;

        static public string GetString(string name)
        {
            if (rm_ == null)
                rm_ = new ResourceManager(typeof(LocalResources));
            return rm_.GetString(name);
        }
    }
}

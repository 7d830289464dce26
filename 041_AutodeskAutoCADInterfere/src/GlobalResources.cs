/*
 * Lazily creates one ResourceManager for GlobalResources and returns named resource objects from
 * it. Lookups always use the invariant culture, so the result does not depend on the user's UI
 * language.
 */
using System.Globalization;
using System.Resources;

namespace Autodesk.AutoCAD.Interfere 
{
    /// <summary>
    /// Global resources class used for resource management.
    /// </summary>
    internal class GlobalResources
    {
        private static System.Resources.ResourceManager mResourceManager;

        public static object GetObject(string name)
        {
            if (mResourceManager == null)
            {
                mResourceManager = new System.Resources.ResourceManager(typeof(GlobalResources));
            }
            return mResourceManager.GetObject(name, CultureInfo.InvariantCulture);
        }
    }
}

/*
 * Lazily creates a shared ResourceManager and serves strings and objects from it. GetString
 * resolves against the current UI culture, while GetObject looks up in the invariant culture.
 */
using System.Globalization;
using System.Resources;

namespace Autodesk.AutoCAD.Interfere 
{
    /// <summary>
    /// Local resources class used in resource management.
    /// </summary>
    internal class LocalResources
    {
        private static System.Resources.ResourceManager mResourceManager;

        public static string GetString(string name)
        {
            if (mResourceManager == null)
            {
                mResourceManager = new System.Resources.ResourceManager(typeof(LocalResources));
            }
            // With no culture argument, the lookup uses the thread's current UI culture, so dialog
            // text such as the position label follows the user's language.
            return mResourceManager.GetString(name);
        } 
        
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

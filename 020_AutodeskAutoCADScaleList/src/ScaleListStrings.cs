using System;
using System.Resources;
using System.Text;

namespace Autodesk.AutoCAD.ScaleList
{
    // Strings class will be used to store all the strings in this dll module
    // All the strings will be read from string resource

    /// <summary>
    /// All the strings in this module are stored in string table resource,
    /// and accessed by this class using GetString function.
    /// </summary>
    public class ScaleListStrings
    {
        static ResourceManager resMgr;

        /// <summary>
        /// ScaleListStrings.GetString("PROMPT_ADD") - for the normal dll
        /// </summary>
        /// <param name="name">the string ID</param>
        /// <returns>String</returns>
        public static string GetString(string name)
        {

            // The manager is created lazily on first use. Without a lock, two threads that arrive
            // together may each build one, and either result works.
            if (resMgr == null)
            {
                resMgr = new ResourceManager(typeof(ScaleListStrings));
            }
            // Returns null when no resource has the given ID.
            return (resMgr.GetString(name));
        }
    }

}

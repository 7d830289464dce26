/*
 * Extension entry point that, on load, finds a resource assembly through the registry and starts
 * tracking the AutoCAD color theme. The other static helpers depend on that setup. Resource
 * strings are read by reflection from the loaded type, and icons are chosen by name, size and
 * current theme. Resource and image lookups that fail return null.
 */
using System;
using System.Reflection;
using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.RasterDesign.UI.Menus;
using Autodesk.RasterDesign.Ribbon;
using System.Resources;
using System.Drawing;
using Autodesk.RasterDesign.VectorTools;
using System.Windows.Media;
using Autodesk.Windows.Media;

namespace Autodesk.RasterDesign.Ribbon
{
    class RibbonArx : IExtensionApplication
    {
        /// <summary>
        /// Set only by LoadResAssembly. It stays null when the registry entry or the type is
        /// missing, and every resource lookup then returns null.
        /// </summary>
        static Type resType;

        /// <summary>
        /// Created in Initialize. isDark reads it, so Initialize has to run first.
        /// </summary>
        private static ARDRibbonThemeServices mReactor;

        public void Initialize()
        {

            LoadResAssembly();

            mReactor = new ARDRibbonThemeServices();
        }

        public void Terminate()
        {
        }

        public static bool isDark()
        {
            return mReactor.IsDarkThemeActive();
        }

        /// <summary>
        /// A resource that exists but is not a string makes the cast throw.
        /// </summary>
        public static string GetResourceString(string name)
        {
            return (string)GetResourceObject(name);
        }

        private static object GetResourceObject(string name)
        {
            object returnValue = null;
            if (!string.IsNullOrEmpty(name) && resType != null)
            {
                try
                {
                    // Calls the static getter of the named property on the resource type, with no
                    // target and no arguments. A missing property or a failing getter is swallowed
                    // and gives null.
                    returnValue = resType.InvokeMember("get_" + name, BindingFlags.InvokeMethod, null, null, null);
                }
                catch (System.Exception)
                {

                }
            }

            return returnValue;
        }

        public static ImageSource LoadImage(string iconName, System.Drawing.Size iconSize)
        {
            if (string.IsNullOrEmpty(iconName))
            {
                return null;
            }
            System.Windows.Media.Imaging.BitmapSource bitmap = null;

            try
            {
                // Example: icon name "Merge" at width 16 in the dark theme resolves to
                // Resources/Merge16_dark.tif in the AeciRibbonRes assembly. In the light theme the
                // suffix is empty. The width is formatted with the invariant culture, and a load
                // failure returns null.
                string darkIcon = (isDark()) ? "_dark" : "";
                bitmap = new AdaptiveBitmap(new Uri(System.FormattableString.Invariant($@"pack://application:,,,/AeciRibbonRes;component/Resources/{iconName}{iconSize.Width}{darkIcon}.tif")));
            }
            catch (System.Exception)
            {

            }

            return bitmap;
        }

        private static bool LoadResAssembly()
        {
            bool isSuccess = false;

            try
            {
                // Reads the LOADER value under the product's per-user Applications\AeciRibbonRes
                // key and loads that file as an assembly. A missing key, an empty value or any
                // exception leaves the result false.
                string resFile = "";
                string m_sApplicationName = "AeciRibbonRes";
                string m_sAcadRootKey = HostApplicationServices.Current.UserRegistryProductRootKey;
                m_sAcadRootKey += "\\Applications\\" + m_sApplicationName;
                RegistryKey oKey = Registry.CurrentUser.OpenSubKey(m_sAcadRootKey,
          false);
                if (oKey != null)
                {
                    resFile = (string)oKey.GetValue("LOADER", "");
                    if (!string.IsNullOrEmpty(resFile))
                    {
                        resType = Assembly.LoadFrom(resFile).GetType("Autodesk.RasterDesign.Ribbon.RibbonResource");
                        if (resType != null)
                        {
                            isSuccess = true;
                        }
                    }
                }
            }
            catch (System.Exception)
            {
                isSuccess = false;
            }

            return isSuccess;
        }


    }
}

// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System;
using System.Collections.Generic;
using System.Reflection;

namespace DevExpress.Skins
{
    /// <summary>
    /// The registered skins: the built-in ones, and one per skin assembly registered, named after
    /// the assembly.
    /// </summary>
    public class SkinManager
    {
        public const string DefaultSkinName = "DevExpress Style";

        private static readonly SkinManager defaultManager = new SkinManager();
        private readonly List<SkinContainer> skins = new List<SkinContainer>();

        private SkinManager()
        {
            skins.Add(new SkinContainer(DefaultSkinName));
            skins.Add(new SkinContainer("Blue"));
        }

        public static SkinManager Default
        {
            get { return defaultManager; }
        }

        public List<SkinContainer> Skins
        {
            get { return skins; }
        }

        /// <summary>Forms are drawn by WinForms here; there are no form skins to switch on.</summary>
        public static void EnableFormSkins()
        {
        }

        public void RegisterAssembly(Assembly assembly)
        {
            string name = assembly.GetName().Name;
            if (skins.Find(s => s.SkinName.Equals(name, StringComparison.OrdinalIgnoreCase)) == null)
            {
                skins.Add(new SkinContainer(name));
            }
        }

        /// <summary>The registered skin of that name (case ignored), else the default skin.</summary>
        public string GetValidSkinName(string skinName)
        {
            SkinContainer skin = skins.Find(s => s.SkinName.Equals(skinName, StringComparison.OrdinalIgnoreCase));
            return skin != null ? skin.SkinName : DefaultSkinName;
        }
    }
}

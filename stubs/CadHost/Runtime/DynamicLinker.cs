// Stand-in for the CAD system: the loader of native application modules. There are no native modules
// here, so it only keeps the list of the modules that are loaded by name.
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Runtime
{
    public sealed class DynamicLinker
    {
        private readonly List<string> loaded = new List<string>();

        internal DynamicLinker()
        {
        }

        /// <summary>The language of the product: the stand-in is the English (United States) one.</summary>
        public int ProductLcid => 1033;

        public bool LoadApp(string fileName, bool printErrors, bool asCommand)
        {
            if (!loaded.Exists(n => string.Equals(n, fileName, StringComparison.OrdinalIgnoreCase)))
                loaded.Add(fileName);
            return true;
        }

        public bool UnloadApp(string fileName, bool printErrors)
        {
            return loaded.RemoveAll(n => string.Equals(n, fileName, StringComparison.OrdinalIgnoreCase)) > 0;
        }

        public bool IsModuleLoaded(string moduleName)
        {
            return loaded.Exists(n => string.Equals(n, moduleName, StringComparison.OrdinalIgnoreCase));
        }

        public void LoadModule(string moduleName, bool fromCommandLine, bool suppressError)
        {
            LoadApp(moduleName, !suppressError, fromCommandLine);
        }
    }
}

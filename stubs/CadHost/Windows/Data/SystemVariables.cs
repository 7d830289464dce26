// Stand-in for the CAD system: the application's system variables that the user interface binds to,
// with their usual defaults (COLORTHEME 0: the dark theme).
using System;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Windows.Data
{
    public sealed class SystemVariables
    {
        private readonly Dictionary<string, SystemVariable> variables = new Dictionary<string, SystemVariable>(StringComparer.OrdinalIgnoreCase)
        {
            { "COLORTHEME", new SystemVariable((short)ColorThemeEnum.ColorThemeDark) },
        };

        internal SystemVariables()
        {
        }

        /// <summary>The variable, or null when the application has none of that name.</summary>
        public SystemVariable this[string name] => variables.TryGetValue(name, out SystemVariable v) ? v : null;
    }
}

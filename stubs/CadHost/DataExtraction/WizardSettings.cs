// Stand-in for the CAD system: the data extraction wizard's part of a template: the types and
// properties that the user selected, and how they are shown.
using System.Collections.Generic;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class WizardSettings
    {
        internal WizardSettings()
        {
        }

        public List<string> SelectedTypeNames { get; set; } = new List<string>();

        public List<string> SelectedPropertyNames { get; set; } = new List<string>();

        /// <summary>The names that the user gave the types and the properties, by global name.</summary>
        public Dictionary<string, string> TypeNameAlias { get; set; } = new Dictionary<string, string>();

        public Dictionary<string, string> PropertyNameAlias { get; set; } = new Dictionary<string, string>();

        public List<string> UnselectedCategories { get; set; } = new List<string>();

        public DisplayOptions DisplayOptions { get; set; }
    }
}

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

        public List<string> SelectedTypeNames { get; } = new List<string>();

        public List<string> SelectedPropertyNames { get; } = new List<string>();

        public DisplayOptions DisplayOptions { get; set; }
    }
}

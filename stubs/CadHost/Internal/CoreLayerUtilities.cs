// Stand-in for the CAD system: the host's layer helpers: regenerating what layers show (there is no
// screen, so that is nothing) and the natural order of layer names ("L2" before "L10").
using System;
using System.Text.RegularExpressions;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.Internal
{
    public static class CoreLayerUtilities
    {
        /// <summary>The flag that asks for a regeneration later rather than now.</summary>
        public static int RegenPending => 1;

        public static void RegenLayers(ObjectId[] layerIds, int regenPending)
        {
        }

        public static void RegenLayers(ObjectId[] layerIds, int regenPending, int regenRequired)
        {
        }

        public static int LayerNameCompareNatural(string name1, string name2)
        {
            string Pad(string s) => Regex.Replace(s ?? "", @"\d+", m => m.Value.PadLeft(20, '0'));
            return string.Compare(Pad(name1), Pad(name2), StringComparison.OrdinalIgnoreCase);
        }
    }
}

// Stand-in for the CAD system: a filter of a selection by typed values; the stand-in knows the
// layer name (code 8, names separated by commas) and the "<or"/"or>" operators (code -4) between them.
using System;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class SelectionFilter
    {
        private readonly TypedValue[] values;

        public SelectionFilter(TypedValue[] value)
        {
            values = value;
        }

        internal bool Accepts(Entity entity)
        {
            var layers = values.Where(v => v.TypeCode == (short)DxfCode.LayerName)
                .SelectMany(v => ((string)v.Value).Split(',')).ToList();
            return layers.Count == 0 || layers.Any(l => string.Equals(l, entity.Layer, StringComparison.OrdinalIgnoreCase));
        }
    }
}

// Stand-in for the CAD system: a layer: its name, state and the properties its objects take by layer.
using System.Collections.Generic;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTableRecord : SymbolTableRecord
    {
        internal Dictionary<ObjectId, LayerViewportProperties> ViewportOverrides { get; private set; } = new Dictionary<ObjectId, LayerViewportProperties>();

        public Color Color { get; set; } = Color.FromColorIndex(ColorMethod.ByAci, 7);

        public EntityColor EntityColor => Color.EntityColor;

        public string Description { get; set; } = "";

        public bool IsFrozen { get; set; }

        public bool IsOff { get; set; }

        public bool IsLocked { get; set; }

        public bool IsHidden { get; set; }

        public bool IsPlottable { get; set; } = true;

        public bool IsDependent => Name != null && Name.Contains("|");

        public bool ViewportVisibilityDefault { get; set; }

        public ObjectId LinetypeObjectId { get; set; }

        public LineWeight LineWeight { get; set; } = LineWeight.ByLineWeightDefault;

        public string PlotStyleName { get; set; } = "Normal";

        public ObjectId PlotStyleNameId { get; set; }

        public bool HasViewportOverrides(ObjectId viewportId) => ViewportOverrides.ContainsKey(viewportId);

        public LayerViewportProperties GetViewportOverrides(ObjectId viewportId)
        {
            if (!ViewportOverrides.TryGetValue(viewportId, out LayerViewportProperties p))
                ViewportOverrides[viewportId] = p = new LayerViewportProperties { Color = Color, LinetypeObjectId = LinetypeObjectId, LineWeight = LineWeight, PlotStyleName = PlotStyleName };
            return p;
        }

        internal override void CopyCollections()
        {
            ViewportOverrides = new Dictionary<ObjectId, LayerViewportProperties>(ViewportOverrides);
        }
    }
}

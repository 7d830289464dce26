// Stand-in for the CAD system: a layer: its name, state (on or off, frozen or thawed, locked or not, hidden: a layer
// that the user interface doesn't list) and the properties its objects take by layer. A name with characters that
// layer names can't hold is refused.
using System.Collections.Generic;
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTableRecord : SymbolTableRecord
    {
        public new string Name
        {
            get { return base.Name; }
            set
            {
                if (string.IsNullOrWhiteSpace(value) || value.IndexOfAny("<>/\\\":;?*|,=`".ToCharArray()) >= 0)
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
                base.Name = value;
            }
        }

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

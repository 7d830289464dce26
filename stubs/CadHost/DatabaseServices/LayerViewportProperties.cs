// Stand-in for the CAD system: a layer's properties in one viewport.
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerViewportProperties
    {
        private Color color;
        private ObjectId linetype;
        private LineWeight lineWeight;
        private string plotStyleName;

        /// <summary>
        /// Setting a property always marks it overridden; unlike AutoCAD's class, this stub has no
        /// call that removes an override.
        /// </summary>
        public Color Color { get => color; set { color = value; IsColorOverridden = true; } }

        public bool IsColorOverridden { get; private set; }

        public ObjectId LinetypeObjectId { get => linetype; set { linetype = value; IsLinetypeOverridden = true; } }

        public bool IsLinetypeOverridden { get; private set; }

        public LineWeight LineWeight { get => lineWeight; set { lineWeight = value; IsLineWeightOverridden = true; } }

        public bool IsLineWeightOverridden { get; private set; }

        public string PlotStyleName { get => plotStyleName; set { plotStyleName = value; IsPlotStyleOverridden = true; } }

        public bool IsPlotStyleOverridden { get; private set; }
    }
}

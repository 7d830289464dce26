// Stand-in for the CAD system: the properties that the drawn geometry takes.
using System;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class DrawableTraits : SubEntityTraits
    {
        public abstract void AddLight(ObjectId lightId);
        public abstract object GetHighlightProperty(HighlightProperty propertyType);
        public abstract void SetHighlightProperty(HighlightProperty propertyType, object value);
        protected abstract void SetLayerFlags(LayerFlags flags);
        public abstract void SetupForEntity(Entity entity);
    }
}

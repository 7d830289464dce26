// Stand-in for the CAD system: a dimension: its overall scale and its measurement's linear factor; its
// measurement drawn as a block of lines and text.
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class Dimension : Entity
    {
        public ObjectId DimBlockId { get; set; }

        public string DimensionStyleName { get; set; } = "Standard";

        public ObjectId DimensionStyle
        {
            get => Database.Record(Database.DimStyleTableId, DimensionStyleName);
            set => DimensionStyleName = ((SymbolTableRecord)value.Database.GetObject(value)).Name;
        }

        public double Dimscale { get; set; } = 1;

        public double Dimlfac { get; set; } = 1;

        public double Dimtxt { get; set; } = 2.5;

        public double Dimasz { get; set; } = 2.5;

        public string TextStyleName { get; set; } = "Standard";

        public ObjectId TextStyleId
        {
            get => Database.Record(Database.TextStyleTableId, TextStyleName);
            set => TextStyleName = ((SymbolTableRecord)value.Database.GetObject(value)).Name;
        }

        public Vector3d Normal { get; set; } = Vector3d.ZAxis;

        public abstract double Measurement { get; }

        /// <summary>The dimension's picture is made from its points each time it is needed.</summary>
        public void RecomputeDimensionBlock(bool forceUpdate)
        {
        }

        /// <summary>The lines, arrows and text that show the dimension.</summary>
        internal abstract DBObjectCollection Picture();

        public override void Explode(DBObjectCollection entitySet)
        {
            foreach (DBObject o in Picture())
            {
                ((Entity)o).SetPropertiesFrom(this);
                entitySet.Add(o);
            }
        }

        public override Extents3d GeometricExtents
        {
            get
            {
                var e = new Extents3d();
                foreach (DBObject o in Picture())
                    e.AddExtents(((Entity)o).GeometricExtents);
                return e;
            }
        }

        public override bool WorldDraw(WorldDraw wd)
        {
            foreach (DBObject o in Picture())
                wd.Geometry.Draw(o);
            return true;
        }
    }
}

// Stand-in for the CAD system: a drawing object that belongs to a block (a space or a block
// definition). There is no screen: highlighting is written to the command line.
using System.Linq;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public abstract class Entity : DBObject
    {
        private Color color;

        /// <summary>The entity's own colour; ByLayer when it has none.</summary>
        public Color Color
        {
            get { return color ?? Color.FromColorIndex(ColorMethod.ByLayer, 256); }
            set { color = value; }
        }

        public string Material { get; set; } = "ByLayer";

        /// <summary>There is no screen to redraw.</summary>
        public void RecordGraphicsModified(bool setModified)
        {
        }

        /// <summary>The objects that follow this one (the associative hatches of its boundary).</summary>
        public ObjectIdCollection GetPersistentReactorIds()
        {
            var ids = new ObjectIdCollection();
            foreach (Hatch h in Database.Objects.OfType<Hatch>())
                if (h.GetAssociatedObjectIds().Contains(ObjectId))
                    ids.Add(h.ObjectId);
            return ids;
        }

        public void Unhighlight()
        {
        }

        public int ColorIndex
        {
            get => Color.ColorIndex;
            set => Color = Color.FromColorIndex(ColorMethod.ByAci, (short)value);
        }

        public EntityColor EntityColor => Color.EntityColor;

        public Transparency Transparency { get; set; }

        /// <summary>The layer by name; its id is looked up in the drawing's layer table.</summary>
        public string Layer { get; set; } = "0";

        public ObjectId LayerId
        {
            get => Database.Record(Database.LayerTableId, Layer);
            set => Layer = ((SymbolTableRecord)value.Database.GetObject(value)).Name;
        }

        public string Linetype { get; set; } = "ByLayer";

        public ObjectId LinetypeId
        {
            get => Database.Record(Database.LinetypeTableId, Linetype);
            set => Linetype = ((SymbolTableRecord)value.Database.GetObject(value)).Name;
        }

        public double LinetypeScale { get; set; } = 1;

        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;

        public string PlotStyleName { get; set; } = "ByLayer";

        public PlotStyleDescriptor PlotStyleNameId { get; set; } = new PlotStyleDescriptor(ObjectId.Null, PlotStyleNameType.PlotStyleNameByLayer);

        public ObjectId MaterialId { get; set; }

        public GraphicsInterface.Mapper MaterialMapper { get; set; }

        public bool CastShadows { get; set; } = true;

        public bool ReceiveShadows { get; set; } = true;

        public bool Visible { get; set; } = true;

        public virtual bool IsPlanar => true;

        /// <summary>Takes the general properties (colour, layer, linetype, weight, ...) of another entity.</summary>
        public void SetPropertiesFrom(Entity other)
        {
            Color = other.Color;
            Layer = other.Layer;
            Linetype = other.Linetype;
            LinetypeScale = other.LinetypeScale;
            LineWeight = other.LineWeight;
            PlotStyleName = other.PlotStyleName;
            Transparency = other.Transparency;
            Visible = other.Visible;
        }

        /// <summary>Moves, turns or scales the entity's geometry.</summary>
        public virtual void TransformBy(Matrix3d transform)
        {
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable);
        }

        /// <summary>Breaks the entity into simpler entities (not in a drawing).</summary>
        public virtual void Explode(DBObjectCollection entitySet)
        {
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotApplicable);
        }

        /// <summary>The box around the entity's geometry.</summary>
        public virtual Extents3d GeometricExtents => throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidExtents);

        /// <summary>The size that depends on the annotation scale (text height of annotative objects) goes back to the stored one.</summary>
        public virtual void ResetScaleDependentProperties()
        {
        }

        public void Highlight()
        {
            Show(ObjectId.Handle.ToString());
        }

        /// <summary>Highlights the entity at the end of the path, seen through the block references before it.</summary>
        public void Highlight(FullSubentityPath subId, bool highlightAll)
        {
            Show(string.Join(">", subId.GetObjectIds().Select(id => id.Handle.ToString())));
        }

        private static void Show(string what)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n[highlighted " + what + "]");
        }
    
        /// <summary>Takes the drawing's current layer, linetype, colour, weight and linetype scale.</summary>
        public void SetDatabaseDefaults(Database database)
        {
            Layer = ((SymbolTableRecord)database.GetObject(database.Clayer)).Name;
            Linetype = ((SymbolTableRecord)database.GetObject(database.Celtype)).Name;
            Color = database.Cecolor;
            LineWeight = database.Celweight;
            LinetypeScale = database.Celtscale;
            ObjectOwner = database;
        }
    }
}

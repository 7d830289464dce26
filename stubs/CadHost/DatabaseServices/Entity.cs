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
        private ObjectId layerId;
        private ObjectId linetypeId;

        /// <summary>The entity's own colour; ByLayer when it has none.</summary>
        public Color Color
        {
            get { return color ?? Color.FromColorIndex(ColorMethod.ByLayer, 256); }
            set { color = value; }
        }

        public int ColorIndex => Color.ColorIndex;

        /// <summary>The layer (layer "0" of the working drawing until one is set).</summary>
        public ObjectId LayerId
        {
            get { return layerId.IsNull ? (Database ?? HostApplicationServices.WorkingDatabase).LayerZero : layerId; }
            set { layerId = value; }
        }

        /// <summary>The layer's name; setting names a layer of the working drawing.</summary>
        public string Layer
        {
            get { return ((LayerTableRecord)LayerId.Database.GetObject(LayerId)).Name; }
            set
            {
                Database db = Database ?? HostApplicationServices.WorkingDatabase;
                LayerId = db.GetObject(db.LayerTableId) is LayerTable t && t.Has(value) ? t[value]
                    : throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            }
        }

        public ObjectId LinetypeId
        {
            get { return linetypeId.IsNull ? (Database ?? HostApplicationServices.WorkingDatabase).ByLayerLinetype : linetypeId; }
            set { linetypeId = value; }
        }

        public string Linetype => ((LinetypeTableRecord)LinetypeId.Database.GetObject(LinetypeId)).Name;

        public LineWeight LineWeight { get; set; } = LineWeight.ByLayer;

        public Transparency Transparency { get; set; } = new Transparency(TransparencyMethod.ByLayer);

        public string Material { get; set; } = "ByLayer";

        public string PlotStyleName { get; set; } = "ByLayer";

        public virtual void TransformBy(Matrix3d transform)
        {
        }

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

        public override object Clone()
        {
            var copy = (Entity)base.Clone();
            copy.OwnerId = ObjectId.Null;
            return copy;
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
    }
}

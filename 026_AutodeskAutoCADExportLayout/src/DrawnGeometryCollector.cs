using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using System.Collections.Generic;
using Autodesk.AutoCAD.LayerManager;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Gathers the ids of objects created in the target database for one source entity drawn
    /// through a viewport.
    /// </summary>
    internal sealed class DrawnGeometryCollector
    {
        internal ObjectIdCollection NewObjectIds
        {
            get { return _newObjCollection; }
        }

        private Entity _sourceEntity =null;
        private ViewportDataCache _sourceVpCache =null;
        private Database _targetDb = null;
        private ObjectIdCollection _newObjCollection = null;
        private BlockTableRecord _assignedOwner = null;
        private Dictionary<ObjectId, ObjectId> _entIdToLinetypeIdMap = null;

        internal DrawnGeometryCollector(Entity ent, ViewportDataCache vp, Database targDb, BlockTableRecord assignedOwner,
            Dictionary<ObjectId, ObjectId> entIdToLinetypeIdMap)
        {
            _sourceEntity = ent;
            _sourceVpCache = vp;
            _targetDb = targDb;
            _newObjCollection = new ObjectIdCollection();
            _assignedOwner = assignedOwner;
            _entIdToLinetypeIdMap = entIdToLinetypeIdMap;
        }

        /// <summary>
        /// Without an owner, starts with an empty linetype map of its own instead of a shared one.
        /// </summary>
        internal DrawnGeometryCollector(Entity ent, ViewportDataCache vp, Database targDb)
        {
            _sourceEntity = ent;
            _sourceVpCache = vp;
            _targetDb = targDb;
            _newObjCollection = new ObjectIdCollection();
            _assignedOwner = null;
            _entIdToLinetypeIdMap = new Dictionary<ObjectId, ObjectId>();
        }
    
        /// <summary>
        /// Draws the source entity through the viewport into the graphics capture and appends what
        /// it drew, as native entities, to the owner (the assigned one, else the entity's own
        /// block). The properties that the drawing set on the way (layer, linetype, colour, ...)
        /// are made current in turn, so each new entity takes those in force when it was drawn;
        /// the database's current properties are put back afterwards.
        /// </summary>
        internal void GenerateAndAppend()
        {
            GiWorldDraw worldDraw = new GiWorldDraw(_sourceEntity.Database, _sourceVpCache);
            worldDraw.GiWorldGeometry.Draw(_sourceEntity);

            ObjectId clayer = _targetDb.Clayer, celtype = _targetDb.Celtype, textstyle = _targetDb.Textstyle;
            Color cecolor = _targetDb.Cecolor;
            LineWeight celweight = _targetDb.Celweight;
            double celtscale = _targetDb.Celtscale;
            using (Transaction trans = _targetDb.TransactionManager.StartTransaction())
            {
                try
                {
                    BlockTableRecord owner = _assignedOwner ?? (BlockTableRecord)trans.GetObject(_sourceEntity.OwnerId, OpenMode.ForWrite);
                    foreach (ObjectIngredient ingredient in worldDraw.Ingredients)
                    {
                        if (!ingredient.IsGeometry)
                        {
                            ingredient.SetPropertyAsCurrent(_targetDb, trans);
                            continue;
                        }
                        Entity entity = ingredient.Geometry as Entity;
                        if (entity == null)
                        {
                            continue;
                        }
                        entity.SetDatabaseDefaults(_targetDb);
                        ObjectId id = owner.AppendEntity(entity);
                        trans.AddNewlyCreatedDBObject(entity, true);
                        _newObjCollection.Add(id);
                        // The linetype of geometry drawn into an external reference's block is
                        // that drawing's, and is mapped to the host's once the reference is bound.
                        if (owner.IsFromExternalReference)
                        {
                            _entIdToLinetypeIdMap[id] = entity.LinetypeId;
                        }
                    }
                }
                finally
                {
                    _targetDb.Clayer = clayer;
                    _targetDb.Celtype = celtype;
                    _targetDb.Textstyle = textstyle;
                    _targetDb.Cecolor = cecolor;
                    _targetDb.Celweight = celweight;
                    _targetDb.Celtscale = celtscale;
                }
                trans.Commit();
            }
        }
}
}

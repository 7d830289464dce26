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
    }
}

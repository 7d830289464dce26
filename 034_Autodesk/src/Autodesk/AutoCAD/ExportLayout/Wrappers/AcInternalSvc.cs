using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class AcInternalSvc
    {
        /// <summary>
        /// The viewport number is passed to the native call unchanged, and its result is not
        /// checked.
        /// </summary>
        public static void SetCurrentViewport(int vpNumber)
        {
            Module1.acedSetCurrentVPort(vpNumber);
        }

        public static void SwitchToModelSpace()
        {
            // Any status other than eOk is turned into a managed exception.
            Acad.ErrorStatus num = Module1.acedMspaceModelDoc();
            if (num != Acad.ErrorStatus.eOk)
            {
                Interop.ThrowExceptionForErrorStatus((int)num);
            }
        }
    
        /// <summary>
        /// Gives the clones in the target space the draw order of their sources in the source space.
        /// </summary>
        public static void bindSortEntsDict(BlockTableRecord targetSpace, ObjectId sourceSpaceId, IdMapping idMap)
        {
            var order = new ObjectIdCollection();
            using (Transaction trans = sourceSpaceId.Database.TransactionManager.StartTransaction())
            {
                var space = (BlockTableRecord)trans.GetObject(sourceSpaceId, OpenMode.ForRead);
                foreach (ObjectId id in space)
                {
                    if (idMap.Contains(id) && !idMap[id].Value.IsNull && idMap[id].Value.Database == targetSpace.Database)
                    {
                        order.Add(idMap[id].Value);
                    }
                }
                trans.Commit();
            }
            using (Transaction trans = targetSpace.Database.TransactionManager.StartTransaction())
            {
                var drawOrder = (DrawOrderTable)trans.GetObject(targetSpace.DrawOrderTableId, OpenMode.ForWrite);
                drawOrder.SetRelativeDrawOrder(order);
                trans.Commit();
            }
        }

        /// <summary>
        /// Detaches a hatch from its boundary objects, so that it no longer follows them.
        /// </summary>
        public static void uprootHatchReactor(ObjectId hatchId)
        {
            using (Transaction trans = hatchId.Database.TransactionManager.StartTransaction())
            {
                if (trans.GetObject(hatchId, OpenMode.ForWrite) is Hatch hatch)
                {
                    hatch.Associative = false;
                }
                trans.Commit();
            }
        }

        /// <summary>
        /// True for the viewport of a model documentation view (none here: such views come from
        /// 3D models that these drawings do not hold).
        /// </summary>
        public static bool IsModelDocView(Viewport viewport)
        {
            return false;
        }

        /// <summary>
        /// True when the entity belongs to the model documentation view of the viewport.
        /// </summary>
        public static bool IsExclusiveToModelDocView(Entity entity, Viewport viewport)
        {
            return false;
        }
}
}

using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ExportLayout.Wrappers;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Classifies a set of entities into clonable, drawable, explodable or skipable groups.
    /// </summary>
    sealed internal class CloneClassifier
    {
        #region member variables
        /// <summary>
        /// The clonable object set.
        /// </summary>
        private ObjectIdCollection _clonable;

        /// <summary>
        /// The drawable object set.
        /// </summary>
        private ObjectIdCollection _drawable;

        /// <summary>
        /// The explodable object set.
        /// </summary>
        private ObjectIdCollection _explodable;

        /// <summary>
        /// The skipable object set.
        /// </summary>
        private ObjectIdCollection _skipable;
        #endregion

        #region constructor & methods
        /// <summary>
        /// Creates a CloneClassifier.
        /// </summary>
        internal CloneClassifier()
        {
            _clonable = new ObjectIdCollection();
            _drawable = new ObjectIdCollection();
            _explodable = new ObjectIdCollection();
            _skipable = new ObjectIdCollection();
        }

        /// <summary>
        /// Inspects AutoCAD entities and classifies the entities into clonable, drawable, explodable, and skipable sets.
        /// </summary>
        /// <param name="fullset">The complete AutoCAD entity set.</param>
        internal void Classify(ObjectIdCollection fullset)
        {
            // An empty set adds nothing; the transaction is taken from the first id's database, so
            // all ids must share it.
            if (fullset.Count > 0)
            {
                using (Transaction trans = fullset[0].Database.TransactionManager.StartTransaction())
                {

                    foreach (ObjectId entId in fullset)
                    {
                        if (entId.IsNull || entId.IsErased)
                            continue;

                        DBObject obj = trans.GetObject(entId, OpenMode.ForRead, false, true);

                        if (obj == null)
                            continue;
                        
                        Entity ent = obj as Entity;

                        // Checks run in a fixed order, skip then explode then clone then draw, so
                        // an entity lands in the first group that accepts it.
                        if (ent == null)
                        {
                            _skipable.Add(entId);
                        }
                        else if (IsSkipable(ent) == true)
                        {
                            _skipable.Add(entId);
                        }
                        else if (IsExplodable(ent) == true)
                        {
                            _explodable.Add(entId);
                        }
                        else if (IsClonable(ent, trans) == true)
                        {
                            _clonable.Add(entId);
                        }
                        else if (IsDrawable(ent) == true)
                        {
                            _drawable.Add(entId);
                        }
                        else
                        {
                            _skipable.Add(entId);
                        }
                    } // end of for loop

                    trans.Commit();
                }//end for Transaction trans
            }//end of if (fullset.Count > 0)
        } // end Classify method
        #endregion

        #region Properties
        /// <summary>
        /// Gets the clonable object set.
        /// </summary>
        internal ObjectIdCollection ClonableObjects
        {
            get
            {
                return _clonable;
            }
        }

        /// <summary>
        /// Gets the drawable object set.
        /// </summary>
        internal ObjectIdCollection DrawableObjects
        {
            get
            {
                return _drawable;
            }
        }

        /// <summary>
        /// Gets the explodable object set.
        /// </summary>
        internal ObjectIdCollection ExlodableObjects
        {
            get
            {
                return _explodable;
            }
        } 
        #endregion

        /// <summary>
        /// Predicate which determines whether a specified AutoCAD entity can be cloned effectively.
        /// </summary>
        /// <param name="ent">The specified AutoCAD entity</param>
        /// <param name="trans">The active transaction.</param>
        /// <returns><i>true</i> if the object can be effectively cloned; otherwise <i>false</i>.</returns>
        internal static bool IsClonable(Entity ent, Transaction trans)
        {
            // Proxies are never cloned; IsDrawable decides whether their graphics can be drawn
            // instead.
            if (ent.IsAProxy)
            {
                return false;
            }

            if (DatabaseUtilities.IsTrueBlockReference(ent))
            {
                BlockReference blockRef = ent as BlockReference;
                // This tests ent, not blockRef, so a null cast result is not caught here.
                if (ent == null)
                    return false;

                // A block is clonable only if every entity in its definition is, checked
                // recursively through nested blocks.
                return BlockRefContentsCloneable(blockRef, trans);
            }


            // objects which are not custom objects, and some known custom objects, can be cloned directly
            // check them first
            if (DatabaseHelper.IsCustomObject(ent.Id) == false)
            {
                return true;
            }
            else if (ent is Table)
            {
                return true;
            }
            else if (ent is MLeader)
            {
                return true;
            }
            else if (ent is Autodesk.AutoCAD.DatabaseServices.Surface)
            {
                return true;
            }
            else if (ent is Autodesk.AutoCAD.DatabaseServices.RasterImage)
            {
                return true;
            }
            else if (ent is DwfReference)
            {
                return true;
            }
            else if (ent is DgnReference)
            {
                return true;
            }
            else if (ent is PdfReference)
            {
                return true;
            }
            else if (ent is Dimension)
            {
                return true;
            }
            else if (ent is Helix)
            {
                return true;
            }
            else
            {
                // acdbarctext and rtext
                RXClass objClass = ent.GetRXClass();
                // These classes are matched by runtime class name because no managed type is used
                // for them.
                if ((objClass.Name == "RText") || (objClass.Name == "AcDbArcAlignedText"))
                {
                    return true;
                }

                // acdbmpolygon
                if (objClass.Name == "AcDbMPolygon")
                {
                    return true;
                }
                // everything else should be handled using a 'dumb' proxy
                return false;
            }
        }

        /// <summary>
        /// Predicate which determines whether a specified AutoCAD entity can be draw effectively.
        /// </summary>
        /// <param name="ent">The specified AutoCAD entity.</param>
        /// <returns><i>true</i> if the specified AutoCAD entity can be drawn effectively; otherwise <i>false</i>.</returns>
        internal static bool IsDrawable(Entity ent)
        {
            if (ent.IsAProxy)
            {
                // ProxyEntity entities are drawable if the GraphicsMetafileType is not kNoMetafile.
                ProxyEntity proxyEntity = ent as ProxyEntity;
                if (proxyEntity != null)
                {
                    // A proxy with stored graphics can still be drawn even though it cannot be
                    // cloned.
                    if (proxyEntity.GraphicsMetafileType != GraphicsMetafileType.NoMetafile)
                    {
                        return true;
                    }
                }
                return false;
            }
            return true;
        }

        /// <summary>
        /// Predicate for an entity which should be exploded rather than cloned in order to maintain
        /// its appearance.  
        /// Currently no entity is exploded.  
        /// Table and mleader have been moved to the clonable objects.
        /// </summary>
        /// <param name="ent">The specified AutoCAD entity.</param>
        /// <returns><i>true</i> if the specified AutoCAD entity can explode to maintain its appearance; otherwise <i>false</i>.</returns>
        internal static bool IsExplodable(Entity ent)
        {
            // Always false, so the explodable set always stays empty.
            return false;
        }

        /// <summary>
        /// Predicate to determine if a specified AutoCAD entity should be skipped when processing.
        /// </summary>
        /// <param name="ent">The specified AutoCAD entity.</param>
        /// <returns><i>true</i> if the specified AutoCAD entity should be skipped; otherwise <i>false</i>.</returns>
        internal static bool IsSkipable(Entity ent)
        {
            if (ent.Visible == false)
            {
                return true;
            }

            // Lights and OLE frames are always skipped.
            if ((ent is Light) || (ent is Ole2Frame))
            {
                return true;
            }

            if (ent.IsAProxy)
            {
                ProxyEntity proxyEntity = ent as ProxyEntity;
                if ((proxyEntity == null) ||
                    (proxyEntity.GraphicsMetafileType == GraphicsMetafileType.NoMetafile))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Predicate to determine whether the AutoCAD entities in a block definition can be cloned effectively.
        /// </summary>
        /// <param name="blockRef">The AutoCAD block reference.</param>
        /// <param name="trans">The current transaction.</param>
        /// <returns><i>true</i> if the entity can be effectively cloned; otherwise <i>false</i>.</returns>
        private static bool BlockRefContentsCloneable(BlockReference blockRef, Transaction trans)
        {
            BlockTableRecord btr = trans.GetObject(blockRef.BlockTableRecord, OpenMode.ForRead)
                as BlockTableRecord;
            if (btr == null)
            {
                return false;
            }

            foreach (ObjectId id in btr)
            {
                Entity ent = trans.GetObject(id, OpenMode.ForRead, false, true)
                    as Entity;

                // Entries that are not entities, or cannot be opened, do not block cloning.
                if (ent == null)
                    continue;

                if (IsClonable(ent, trans) == false)
                {
                    return false;
                }
            }

            return true;
        }
    }// end of  class
}

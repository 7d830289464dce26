using System;

using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    ///   An utility class used to optimize the entity color and layer setting.
    ///   Analysing the entity's source and target database.
    /// </summary>
    /// 
    sealed class MatchProperties
    {
        string _layerName;
        ObjectId _layerId;
        string _linetypeName;
        ObjectId _linetypeId;
        PlotStyleNameType _plotStyleType;
        string _plotStyleName;
        ObjectId _plotStyleId;
        LineWeight _lineWeight;
        Color _color;
        double _linetypeScale;

        ///<summary>
        ///    Copies the source properties to the destination entity.
        ///  This function will be used to optimize the property transfer operation
        ///</summary>
        ///
        ///<param name="dest"> Entity object to which properties needs to match </param>
        ///<param name="source"> Entity to get the source properties </param>
        
        internal static void Match(Entity dest, Entity source)
        {
            // Null arguments raise InvalidInput instead of being ignored.
            if ((dest == null) || (source == null))
                throw new Autodesk.AutoCAD.Runtime.Exception(
                    Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);

            // Ids can only be shared within one database; across databases, properties are copied
            // by name so that they resolve in the target.
            if (dest.Database == source.Database)
            {
                dest.LayerId = source.LayerId;
                dest.LinetypeId = source.LinetypeId;
                // PlotStyleMode false means named plot styles, the only case in which a plot style
                // name is copied.
                if (dest.Database.PlotStyleMode == false)
                    dest.PlotStyleNameId = source.PlotStyleNameId;
            }
            else
            {
                // The layer is assigned only when it exists or was cloned in; otherwise the
                // destination keeps its current layer.
                if (EnsureLayerExist(source.LayerId, dest.Database))
                    dest.Layer = source.Layer;
                dest.Linetype = source.Linetype;
                if (dest.Database.PlotStyleMode == false)
                {
                    // A by-id plot style is carried by name; ByLayer, ByBlock and similar kinds
                    // are rebuilt from their type with a null id.
                    if (source.PlotStyleNameId.Type ==
                        PlotStyleNameType.PlotStyleNameById)
                        dest.PlotStyleName = source.PlotStyleName;
                    else
                        dest.PlotStyleNameId = 
                            new PlotStyleDescriptor(
                            ObjectId.Null, source.PlotStyleNameId.Type);
                }
            }
            // Lineweight, color and linetype scale are plain values, so they are copied the same
            // way in both branches.
            dest.LineWeight = source.LineWeight;
            dest.Color = source.Color;
            dest.LinetypeScale = source.LinetypeScale;
        }


        ///<summary>
        /// Constructor initializes the properties from source entity
        ///</summary>
        ///
        ///<param name="source"> Entity object from which properties needs to be copied </param>

        internal MatchProperties(Entity source)
        {
            if (source == null)
                throw new Autodesk.AutoCAD.Runtime.Exception(
                    Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);

            _layerName = source.Layer;
            _layerId = source.LayerId;
            _linetypeName = source.Linetype;
            _linetypeId = source.LinetypeId;
            _plotStyleType = source.PlotStyleNameId.Type;
            // The name and id stay null unless the source uses named plot styles with a by-id
            // style.
            _plotStyleName = null;
            _plotStyleId = ObjectId.Null;

            if (source.Database.PlotStyleMode == false &&
                  _plotStyleType == PlotStyleNameType.PlotStyleNameById)
            {
                _plotStyleName = source.PlotStyleName;
                _plotStyleId = source.PlotStyleNameId.Id;
            }

            _lineWeight = source.LineWeight;
            _color = source.Color;
            _linetypeScale = source.LinetypeScale;
        }


        ///<summary>
        /// Function to apply initialized matchproperties to the entity
        ///</summary>
        ///
        ///<param name="dest">Entity object to which properties needs to match</param>

        internal void Apply(Entity dest)
        {
            if (dest == null)
                throw new Autodesk.AutoCAD.Runtime.Exception(
                    Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);

            // The source database is taken from the stored layer id, because the source entity
            // itself is not kept.
            if (dest.Database == _layerId.Database)
            {
                dest.LayerId = _layerId;
                dest.LinetypeId = _linetypeId;
                if (dest.Database.PlotStyleMode == false)
                    dest.PlotStyleNameId =
                        new PlotStyleDescriptor(_plotStyleId, _plotStyleType);
            }
            else
            {
                if (this.EnsureLayerExist(dest.Database))
                    dest.Layer = _layerName;
                dest.Linetype = _linetypeName;
                if (dest.Database.PlotStyleMode == false)
                {
                    if (_plotStyleType == PlotStyleNameType.PlotStyleNameById)
                        dest.PlotStyleName = _plotStyleName;
                    else
                        dest.PlotStyleNameId = 
                            new PlotStyleDescriptor(
                            ObjectId.Null, _plotStyleType);
                }
            }

            dest.LineWeight = _lineWeight;
            dest.Color = _color;
            dest.LinetypeScale = _linetypeScale;
        }


        ///<summary>
        /// If the layer of initialized source ID exists in the destination
        /// database, the function returns true. If it doesn't exists,
        /// the function uses WblockCloneObjects to forcibly copy the layer 
        /// as well as the symbology in the databse.
        ///</summary>
        ///
        ///<param name="srcLyrId"> Source layer ObjectId to be checked for existance</param>        
        ///<param name="destDb"> Destination database to compare for the layer existance</param>        
        ///
        ///<returns> True if the layer exists </returns>

        internal static bool EnsureLayerExist(ObjectId srcLyrId, Database destDb)
        {
            // Opens a transaction on the destination and a nested one on the source; each early
            // return disposes both without committing.
            using (Transaction trans = destDb.TransactionManager.StartTransaction())
            {
                LayerTable layerTable =
                    trans.GetObject(destDb.LayerTableId, OpenMode.ForRead) as LayerTable;
                if (!DebugUtil.Verify(layerTable != null))
                    return false;

                using (Transaction srctrans = 
                   srcLyrId.Database.TransactionManager.StartTransaction())
                {
                    LayerTableRecord ltr =
                        srctrans.GetObject(srcLyrId, OpenMode.ForRead, false)
                            as LayerTableRecord;
                    if (!DebugUtil.Verify(ltr != null))
                        return false;

                    // Layers are matched by name only, so an existing layer with the same name is
                    // reused unchanged.
                    if (layerTable.Has(ltr.Name))
                        return true;

                    // Use WblockClone to forcibly create the layer and symbology
                    using (IdMapping map = new IdMapping())
                    {
                        using (ObjectIdCollection collection = new ObjectIdCollection())
                        {
                            collection.Add(srcLyrId);
                            // Ignore keeps any existing record; the clone also brings over the
                            // linetype the layer refers to.
                            destDb.WblockCloneObjects(
                                collection,
                                layerTable.ObjectId,
                                map, DuplicateRecordCloning.Ignore,
                                false);
                            // Checks again after cloning, because Ignore or a failed clone can
                            // leave the name absent.
                            if (!layerTable.Has(ltr.Name))
                                return false;
                        }
                    }
                }
                trans.Commit();
            }
            return true;
        }


        ///<summary>
        /// Ensures that the layer exists in the database
        ///</summary>
        ///
        ///<param name="destDb"> Destination database in which layer has to be checked for existance </param>
        ///
        ///<returns> True if the layer exists </returns>

        internal bool EnsureLayerExist(Database destDb)
        {
            return EnsureLayerExist(_layerId, destDb);
        }
    }
}

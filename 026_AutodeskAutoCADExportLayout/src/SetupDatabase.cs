/*
 * Builds up a new drawing database so that it matches a source drawing for the export of one
 * layout, and later fixes it up. InitialNewDB runs first: it copies header variables, viewport,
 * grid and snap settings, layout limits and plot settings, and records the source's current layer
 * name. It then clones text styles, linetypes and dimension styles, and overwrites dictionary-held
 * styles. FinalizeNewDb runs after the destination's symbol tables are filled and relies on the
 * layout id and layer name stored by InitialNewDB. Each reference to a style, block or linetype is
 * carried across by looking up the same name in the destination, since source ObjectIds mean
 * nothing in the new database.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.ExportLayout ;
using Exception = Autodesk.AutoCAD.Runtime.Exception;
using Autodesk.AutoCAD.ExportLayout.Wrappers;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Keeps two pieces of state between the set-up call and the finalize call, so one instance
    /// must serve one source layout from InitialNewDB through FinalizeNewDb. The dimension helpers,
    /// ResetDimStyleText, UpdateAllDimensions and the static AdjustDimensionHeight, work only on
    /// the databases they are given.
    /// </summary>
    internal sealed class SetupDatabase
    {
        /// <summary>
        /// Holds the name of the source's current layer, not its id, because layer records are not
        /// cloned by this class. SetCurrentLayer later finds the destination layer with this name.
        /// The field stays null until InitialNewDB runs GetCLayerName.
        /// </summary>
        private string    _clayerName;
        /// <summary>
        /// Holds the id of the source layout being exported, a Layout object in the source
        /// database. InitialSpecialSysvars and InitialPlotSettingsInDB both open it, so it has to
        /// be set before either of them runs.
        /// </summary>
        private ObjectId  _layoutId;

        /// <summary>
        /// Leaves both fields at their defaults, a null name and ObjectId.Null, until InitialNewDB
        /// fills them.
        /// </summary>
        public SetupDatabase ()
        {
        }

        /// <summary>
        /// Copies settings and styles from sourceDB into newDB in a fixed order. Plain header
        /// values come first, then the viewport-table settings, then values that are forced or
        /// taken from the layout, then the model layout's plot settings. The current layer name is
        /// recorded after that, and finally symbol-table and dictionary styles are cloned.
        /// Dictionary styles come last because their linetype and text style references are looked
        /// up in the tables CopyOtherTableItems has just filled.
        /// </summary>
        public void InitialNewDB (Database sourceDB, ObjectId layoutId, Database newDB)
        {
            // Must be stored before the helper calls below, because InitialSpecialSysvars and
            // InitialPlotSettingsInDB open this id through a source transaction.
            _layoutId = layoutId;
            // Copies only values that need no mapping between databases. Id-valued variables such
            // as Textstyle or Celtype are set later in FinalizeNewDb, once matching records exist
            // in newDB.
            InitialSysvarsInDB(sourceDB, newDB);
            InitialSysvarsInVP(sourceDB, newDB);
            // Runs after the plain copy, so the values it forces win for the variables it sets:
            // the insertion base at the origin, thickness 0, TileMode on, the 1:1 annotation
            // scale, and limits taken from the layout.
            InitialSpecialSysvars(sourceDB, newDB);
            // Writes the source layout's plot configuration onto newDB's model layout. If no
            // PlotSettingsValidator is current, nothing is changed.
            InitialPlotSettingsInDB(sourceDB, newDB);

            // Only the name is captured here. The matching layer is chosen in FinalizeNewDb, after
            // layers have been put into newDB by code outside this class.
            _clayerName = GetCLayerName(sourceDB);

            // Copies over all the other symboltables
            // We shouldn't be copying LayerTable items, so, we are not
            CopyOtherTableItems(sourceDB, newDB);

            // copy the dictionary items
            CopyDictionaryItems(sourceDB, newDB);
        }

        /// <summary>
        /// Completes newDB once its tables hold the cloned records. It copies the default layer
        /// properties, sets the current layer and summary info, and then re-points each
        /// current-style variable to the destination record with the same name. sourcePaperspaceId
        /// should name a paper-space Viewport entity; its size and centre are copied onto the
        /// destination's active viewport record. If a source id is invalid or erased, or its name
        /// is missing in the destination, the destination keeps its own default for that variable.
        /// </summary>
        public void FinalizeNewDb(Database sourceDB, Database newDB, ObjectId sourcePaperspaceId)
        {
            // Runs before SetCurrentLayer, so layer 0 and Defpoints already carry the source's
            // colour, linetype and state if either becomes current.
            CopyDefaultLayerProperties(sourceDB, newDB);

            // Uses the name stored by InitialNewDB. If newDB has no layer with that name, Clayer
            // stays at newDB's existing value.
            SetCurrentLayer(newDB);

            // SummaryInfo is assigned whole from the source, so drawing properties travel
            // unchanged.
            newDB.SummaryInfo = sourceDB.SummaryInfo;

            // copy style id's (We could not copy them before the symboltables were created)
            using (Transaction sourceTr = sourceDB.TransactionManager.StartTransaction())
            using (Transaction targetTr = newDB.TransactionManager.StartTransaction ())
            {
                // Every block below follows one pattern. The source variable's record is opened in
                // sourceTr to read its name, and that name is looked up in the matching
                // destination table opened in targetTr. For example, if sourceDB.Textstyle is a
                // record named "Notes" and the destination table Has("Notes"), newDB.Textstyle
                // becomes the destination's "Notes" id; otherwise it is left alone.
                TextStyleTable  targetTextStyles = targetTr.GetObject(newDB.TextStyleTableId, OpenMode.ForRead) as TextStyleTable;
                if (targetTextStyles != null)
                {
                    // textstyle
                    var targetid = sourceDB.Textstyle;
                    // The validity and erased checks skip null or erased ids, so GetObject is only
                    // called for a record that can be opened.
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        // The record is read only for its Name; the cast to SymbolTableRecord is
                        // the common base of every table used here.
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetTextStyles.Has(btr.Name))
                                newDB.Textstyle = targetTextStyles[btr.Name];
                        }
                    }

                    // dimtxsty
                    targetid = sourceDB.Dimtxsty;
                    // The dimension text style lives in the same text style table, so it reuses
                    // targetTextStyles instead of opening the table again.
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetTextStyles.Has(btr.Name))
                                newDB.Dimtxsty = targetTextStyles[btr.Name];
                        }
                    }
                }

                // dimstyle
                DimStyleTable  targetDimStyleTable = targetTr.GetObject(newDB.DimStyleTableId, OpenMode.ForRead) as DimStyleTable;
                // The current dimension style is matched by name in the dimension style table.
                // That table was filled with DuplicateRecordCloning.Replace in
                // CopyOtherTableItems, so same-named records in it carry the source's settings.
                if (targetDimStyleTable != null)
                {
                    // targetDimStyleTable
                    var targetid = sourceDB.Dimstyle;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetDimStyleTable.Has(btr.Name))
                                newDB.Dimstyle = targetDimStyleTable[btr.Name];
                        }
                    }
                }

                // ucs
                UcsTable   targetUcsTable = targetTr.GetObject(newDB.UcsTableId, OpenMode.ForRead) as UcsTable;
                // UcsBase and PucsBase are both mapped through the UCS table by name. An unnamed
                // or missing UCS leaves the destination value as it was.
                if (targetUcsTable != null)
                {
                    // UcsBase
                    var targetid = sourceDB.UcsBase;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetUcsTable.Has(btr.Name))
                                newDB.UcsBase = targetUcsTable[btr.Name];
                        }
                    }

                    // PucsBase
                    targetid = sourceDB.PucsBase;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetUcsTable.Has(btr.Name))
                                newDB.PucsBase = targetUcsTable[btr.Name];
                        }
                    }
                }

                // block tables
                BlockTable  targetBlockTable = targetTr.GetObject(newDB.BlockTableId, OpenMode.ForRead) as BlockTable;
                // Arrowhead block variables are mapped through the block table by the block's
                // name.
                if (targetBlockTable != null)
                {
                    var targetid = sourceDB.Dimblk;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject (targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            // Annotative arrowhead blocks are never mapped; for them the
                            // destination keeps its default Dimblk value. The Has check is
                            // evaluated only after the annotative test has passed.
                            if ((AnnoObjectHandler.IsObjectAnnotative(btr) == false) && targetBlockTable.Has(btr.Name))
                                newDB.Dimblk = targetBlockTable[btr.Name];
                        }
                    }

                    // Dimblk1 and Dimblk2 are mapped independently of Dimblk, so each can resolve
                    // to a different block or stay unmapped on its own.
                    targetid = sourceDB.Dimblk1;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if ((AnnoObjectHandler.IsObjectAnnotative(btr) == false) && targetBlockTable.Has(btr.Name))
                                newDB.Dimblk1 = targetBlockTable[btr.Name];
                        }
                    }

                    targetid = sourceDB.Dimblk2;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if ((AnnoObjectHandler.IsObjectAnnotative(btr) == false) && targetBlockTable.Has(btr.Name))
                                newDB.Dimblk2 = targetBlockTable[btr.Name];
                        }
                    }

                    // The leader arrow block follows the same non-annotative, name-matched rule as
                    // the other arrow blocks.
                    targetid = sourceDB.Dimldrblk;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if ((AnnoObjectHandler.IsObjectAnnotative(btr) == false) && targetBlockTable.Has(btr.Name))
                                newDB.Dimldrblk = targetBlockTable[btr.Name];
                        }
                    }
                }

                // linetype
                LinetypeTable   targetLinetypeTable = targetTr.GetObject(newDB.LinetypeTableId, OpenMode.ForRead) as LinetypeTable;
                // The linetype table supplies the current entity linetype and the three dimension
                // linetypes. Each is mapped only when its name exists in the destination table.
                if (targetLinetypeTable != null)
                {
                    // Celtype covers only named linetype records found in the table; any other
                    // value leaves newDB.Celtype unchanged.
                    var targetid = sourceDB.Celtype;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetLinetypeTable.Has(btr.Name))
                                newDB.Celtype = targetLinetypeTable[btr.Name];
                        }
                    }

                    // Dimltex1, Dimltex2 and Dimltype are handled separately, so a missing name
                    // for one does not stop the others.
                    targetid = sourceDB.Dimltex1;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetLinetypeTable.Has(btr.Name))
                                newDB.Dimltex1 = targetLinetypeTable[btr.Name];
                        }
                    }

                    targetid = sourceDB.Dimltex2;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetLinetypeTable.Has(btr.Name))
                                newDB.Dimltex2 = targetLinetypeTable[btr.Name];
                        }
                    }

                    targetid = sourceDB.Dimltype;
                    if (targetid.IsValid && (targetid.IsErased == false))
                    {
                        using (var btr = sourceTr.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                        {
                            if (targetLinetypeTable.Has(btr.Name))
                                newDB.Dimltype = targetLinetypeTable[btr.Name];
                        }
                    }
                }

                // paperspace viewport
                var sourceViewport = sourceTr.GetObject(sourcePaperspaceId, OpenMode.ForRead, false) as Viewport;
                // The cast with "as" lets any id that is not a Viewport entity, including a null
                // one, skip the viewport copy without throwing.
                if (sourceViewport != null)
                {
                    // The viewport table is opened without erased records (the false argument), so
                    // only live records can be found.
                    var targetVpTable = targetTr.GetObject(newDB.ViewportTableId, OpenMode.ForRead, false) as ViewportTable;
                    // Only the record named by SymbolUtilityServices.ViewportActiveName is
                    // updated; other viewport table records are untouched.
                    if ((targetVpTable != null) && targetVpTable.Has(SymbolUtilityServices.ViewportActiveName))
                    {
                        var id = targetVpTable[SymbolUtilityServices.ViewportActiveName];
                        // This record is opened for write, and it is the only object this method
                        // changes inside targetTr, which is why targetTr is committed at the end.
                        var targetViewport = targetTr.GetObject(id, OpenMode.ForWrite, false) as ViewportTableRecord;
                        if (targetViewport != null)
                        {
                            // Height and Width are copied directly from the paper-space viewport
                            // entity, so the model-space active view frames the same extent as the
                            // layout viewport.
                            targetViewport.Height = sourceViewport.Height;
                            targetViewport.Width = sourceViewport.Width;

                            // Viewport.CenterPoint is a 3D point while the table record takes a 2D
                            // one, so Z is dropped. For example, a source centre of (100, 50, 0)
                            // becomes (100, 50).
                            Point2d centerPoint = new Point2d (sourceViewport.CenterPoint.X, sourceViewport.CenterPoint.Y);
                            targetViewport.CenterPoint = centerPoint;

                            // CircleSides is narrowed to short to fit the table record property.
                            targetViewport.CircleSides = (short) sourceViewport.CircleSides;
                        }
                    }
                }

                // Dictionaries
                DBDictionary  targetMLStyleDict = targetTr.GetObject(newDB.MLStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                // Dictionary-held styles are mapped by entry key rather than by record name.
                // NameAt finds the key under which the source id sits in the source dictionary,
                // and that key is then looked up in the destination dictionary.
                if (targetMLStyleDict != null)
                {
                    DBDictionary  sourceMLStyleDict =  sourceTr.GetObject(sourceDB.MLStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                    if (sourceMLStyleDict != null)
                    {
                        // CMLStyle
                        ObjectId  targetid = sourceDB.CmlstyleID;
                        if (targetid.IsValid && (targetid.IsErased == false))
                        {
                            string  objectName = sourceMLStyleDict.NameAt(targetid);
                            // NameAt is checked for null, so an id that is not an entry in the
                            // source dictionary leaves the destination value unchanged.
                            if ((null != objectName) && targetMLStyleDict.Contains(objectName))
                                newDB.CmlstyleID = targetMLStyleDict.GetAt(objectName);
                        }
                    }
                }

                // The current multileader style follows the same key-based lookup in the
                // multileader style dictionaries.
                DBDictionary  targetMLeaderStyleDict = targetTr.GetObject(newDB.MLeaderStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                if (targetMLeaderStyleDict != null)
                {
                    DBDictionary  sourceMLeaderStyleDict =  sourceTr.GetObject(sourceDB.MLeaderStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                    if (sourceMLeaderStyleDict != null)
                    {
                        // CMLeaderStyle
                        ObjectId  targetid = sourceDB.MLeaderstyle;
                        if (targetid.IsValid && (targetid.IsErased == false))
                        {
                            string  objectName = sourceMLeaderStyleDict.NameAt(targetid);
                            if ((null != objectName) && targetMLeaderStyleDict.Contains(objectName))
                                newDB.MLeaderstyle = targetMLeaderStyleDict.GetAt(objectName);
                        }
                    }
                }

                // The current table style is mapped the same way, through the table style
                // dictionaries.
                DBDictionary  targetTableStyleDict = targetTr.GetObject(newDB.TableStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                if (targetTableStyleDict != null)
                {
                    DBDictionary  sourceTableStyleDict =  sourceTr.GetObject(sourceDB.TableStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                    if (sourceTableStyleDict != null)
                    {
                        // CTableStyle
                        ObjectId  targetid = sourceDB.Tablestyle;
                        if (targetid.IsValid && (targetid.IsErased == false))
                        {
                            string  objectName = sourceTableStyleDict.NameAt (targetid);
                            if ((null != objectName) && targetTableStyleDict.Contains(objectName))
                                newDB.Tablestyle = targetTableStyleDict.GetAt(objectName);
                        }
                    }
                }

                // Only a by-id plot style descriptor carries an object to map. Every other
                // descriptor type is copied as its type with ObjectId.Null, so a by-layer source,
                // for example, stays by-layer in newDB.
                if (PlotStyleNameType.PlotStyleNameById == sourceDB.PlotStyleNameId.Type)
                {
                    DBDictionary targetPlotStyleNameDict = targetTr.GetObject(newDB.PlotStyleNameDictionaryId, OpenMode.ForRead)
                        as DBDictionary;
                    if (targetPlotStyleNameDict != null)
                    {
                        DBDictionary sourcePlotStyleNameDict = sourceTr.GetObject(sourceDB.PlotStyleNameDictionaryId, OpenMode.ForRead)
                            as DBDictionary;
                        if (sourcePlotStyleNameDict != null)
                        {
                            ObjectId targetid = sourceDB.PlotStyleNameId.Id;
                            if (targetid.IsValid && (targetid.IsErased == false))
                            {
                                string objectName = sourcePlotStyleNameDict.NameAt(targetid);
                                if ((null != objectName) && targetPlotStyleNameDict.Contains(objectName))
                                {
                                    // A new descriptor is built around the destination dictionary
                                    // entry, with the type fixed to PlotStyleNameById. A source
                                    // entry that is missing from the destination leaves
                                    // newDB.PlotStyleNameId as it was.
                                    PlotStyleDescriptor psd = new PlotStyleDescriptor(
                                        targetPlotStyleNameDict.GetAt(objectName), PlotStyleNameType.PlotStyleNameById);

                                    newDB.PlotStyleNameId = psd;
                                }
                            }
                        }
                    }
                }
                else
                {
                    newDB.PlotStyleNameId = new PlotStyleDescriptor(ObjectId.Null, sourceDB.PlotStyleNameId.Type);
                }

                // The three visual-style variables are mapped through the visual style
                // dictionaries by key. Each is checked separately, so one unmatched key does not
                // block the others.
                DBDictionary targetVisualStyleTable = targetTr.GetObject(newDB.VisualStyleDictionaryId, OpenMode.ForRead)
                    as DBDictionary;
                if (targetVisualStyleTable != null)
                {
                    DBDictionary sourceVisualStyleTable = sourceTr.GetObject(sourceDB.VisualStyleDictionaryId, OpenMode.ForRead)
                        as DBDictionary;
                    if (sourceVisualStyleTable != null)
                    {
                        ObjectId targetid = sourceDB.dragvs;
                        if (targetid.IsValid && (targetid.IsErased == false))
                        {
                            string objectName = sourceVisualStyleTable.NameAt(targetid);
                            if ((null != objectName) && targetVisualStyleTable.Contains(objectName))
                                newDB.dragvs = targetVisualStyleTable.GetAt(objectName);
                        }

                        targetid = sourceDB.Interfereobjvs;
                        if (targetid.IsValid && (targetid.IsErased == false))
                        {
                            string objectName = sourceVisualStyleTable.NameAt(targetid);
                            if ((null != objectName) && targetVisualStyleTable.Contains(objectName))
                                newDB.Interfereobjvs = targetVisualStyleTable.GetAt(objectName);
                        }

                        targetid = sourceDB.Interferevpvs;
                        if (targetid.IsValid && (targetid.IsErased == false))
                        {
                            string objectName = sourceVisualStyleTable.NameAt(targetid);
                            if ((null != objectName) && targetVisualStyleTable.Contains(objectName))
                                newDB.Interferevpvs = targetVisualStyleTable.GetAt(objectName);
                        }
                    }
                }

                // The current material is mapped by its key in the material dictionaries.
                DBDictionary targetMaterialDict = targetTr.GetObject(newDB.MaterialDictionaryId, OpenMode.ForRead)
                    as DBDictionary;
                if (targetMaterialDict != null)
                {
                    DBDictionary sourceMaterialDict = sourceTr.GetObject(sourceDB.MaterialDictionaryId, OpenMode.ForRead)
                        as DBDictionary;
                    if (sourceMaterialDict != null)
                    {
                        ObjectId targetid = sourceDB.Cmaterial;
                        if (targetid.IsValid && (targetid.IsErased == false))
                        {
                            string  objectName = sourceMaterialDict.NameAt(targetid);
                            if ((null != objectName) && targetMaterialDict.Contains(objectName))
                                newDB.Cmaterial = targetMaterialDict.GetAt(objectName);
                        }
                    }
                }

                // Only targetTr is committed. sourceTr was used only for reads and is disposed
                // uncommitted when the using block ends.
                targetTr.Commit ();
            }
        }

        /// <summary>
        /// Copies header variables one by one from source to new database. Every entry here is
        /// assigned straight across, so the list must hold only values that mean the same in both
        /// databases. Style, block, linetype and dictionary id variables belong in FinalizeNewDb
        /// instead.
        /// </summary>
        private void InitialSysvarsInDB (Database sourceDB, Database newDB)
        {
            newDB.AllowExtendedNames = sourceDB.AllowExtendedNames;
            newDB.Angbase = sourceDB.Angbase;
            newDB.Angdir = sourceDB.Angdir;
            newDB.AnnotativeDwg = sourceDB.AnnotativeDwg;
            newDB.Attmode = sourceDB.Attmode;

            newDB.Aunits = sourceDB.Aunits;
            newDB.Auprec = sourceDB.Auprec;
            newDB.CameraDisplay = sourceDB.CameraDisplay;
            newDB.CameraHeight = sourceDB.CameraHeight;
            newDB.Cecolor = sourceDB.Cecolor;
            newDB.Celtscale = sourceDB.Celtscale;
            newDB.Celweight = sourceDB.Celweight;
            newDB.Chamfera = sourceDB.Chamfera;
            newDB.Chamferb = sourceDB.Chamferb;
            newDB.Chamferc = sourceDB.Chamferc;
            newDB.Chamferd = sourceDB.Chamferd;
            newDB.Cmljust = sourceDB.Cmljust;
            newDB.Cmlscale = sourceDB.Cmlscale;
            newDB.Cshadow = sourceDB.Cshadow;
            newDB.DgnFrame = sourceDB.DgnFrame;
            newDB.Dimadec = sourceDB.Dimadec;
            newDB.Dimalt = sourceDB.Dimalt;
            newDB.Dimaltd = sourceDB.Dimaltd;
            newDB.Dimaltf = sourceDB.Dimaltf;
            newDB.Dimaltrnd = sourceDB.Dimaltrnd;
            newDB.Dimalttd = sourceDB.Dimalttd;
            newDB.Dimalttz = sourceDB.Dimalttz;
            newDB.Dimaltu = sourceDB.Dimaltu;
            newDB.Dimaltz = sourceDB.Dimaltz;
            newDB.Dimapost = sourceDB.Dimapost;
            newDB.Dimarcsym = sourceDB.Dimarcsym;
            newDB.Dimaso = sourceDB.Dimaso;
            newDB.DimAssoc = sourceDB.DimAssoc;
            newDB.Dimasz = sourceDB.Dimasz;
            newDB.Dimatfit = sourceDB.Dimatfit;
            newDB.Dimaunit = sourceDB.Dimaunit;
            newDB.Dimazin = sourceDB.Dimazin;
            newDB.Dimcen = sourceDB.Dimcen;
            newDB.Dimclrd = sourceDB.Dimclrd;
            newDB.Dimclre = sourceDB.Dimclre;
            newDB.Dimclrt = sourceDB.Dimclrt;
            newDB.Dimdec = sourceDB.Dimdec;
            newDB.Dimdle = sourceDB.Dimdle;
            newDB.Dimdli = sourceDB.Dimdli;
            newDB.Dimdsep = sourceDB.Dimdsep;
            newDB.Dimexe = sourceDB.Dimexe;
            newDB.Dimexo = sourceDB.Dimexo;
            newDB.Dimfrac = sourceDB.Dimfrac;
            newDB.Dimfxlen = sourceDB.Dimfxlen;
            newDB.DimfxlenOn = sourceDB.DimfxlenOn;
            newDB.Dimgap = sourceDB.Dimgap;
            newDB.Dimjogang = sourceDB.Dimjogang;
            newDB.Dimjust = sourceDB.Dimjust;
            newDB.Dimlfac = sourceDB.Dimlfac;
            newDB.Dimlim = sourceDB.Dimlim;
            newDB.Dimlunit = sourceDB.Dimlunit;
            newDB.Dimlwd = sourceDB.Dimlwd;
            newDB.Dimlwe = sourceDB.Dimlwe;
            newDB.Dimpost = sourceDB.Dimpost;
            newDB.Dimrnd = sourceDB.Dimrnd;
            newDB.Dimsah = sourceDB.Dimsah;
            newDB.Dimscale = sourceDB.Dimscale;
            newDB.Dimsd1 = sourceDB.Dimsd1;
            newDB.Dimsd2 = sourceDB.Dimsd2;
            newDB.Dimse1 = sourceDB.Dimse1;
            newDB.Dimse2 = sourceDB.Dimse2;
            newDB.Dimsho = sourceDB.Dimsho;
            newDB.Dimsoxd = sourceDB.Dimsoxd;
            newDB.Dimtad = sourceDB.Dimtad;
            newDB.Dimtdec = sourceDB.Dimtdec;
            newDB.Dimtfac = sourceDB.Dimtfac;
            newDB.Dimtfill = sourceDB.Dimtfill;
            newDB.Dimtfillclr = sourceDB.Dimtfillclr;
            newDB.Dimtih = sourceDB.Dimtih;
            newDB.Dimtix = sourceDB.Dimtix;
            newDB.Dimtm = sourceDB.Dimtm;
            newDB.Dimtmove = sourceDB.Dimtmove;
            newDB.Dimtofl = sourceDB.Dimtofl;
            newDB.Dimtoh = sourceDB.Dimtoh;
            newDB.Dimtol = sourceDB.Dimtol;
            newDB.Dimtolj = sourceDB.Dimtolj;
            newDB.Dimtp = sourceDB.Dimtp;
            newDB.Dimtsz = sourceDB.Dimtsz;
            newDB.Dimtvp = sourceDB.Dimtvp;
            newDB.Dimtxt = sourceDB.Dimtxt;
            newDB.Dimtzin = sourceDB.Dimtzin;
            newDB.Dimupt = sourceDB.Dimupt;
            newDB.Dimzin = sourceDB.Dimzin;
            newDB.DispSilh = sourceDB.DispSilh;
            newDB.DrawOrderCtl = sourceDB.DrawOrderCtl;
            newDB.DwfFrame = sourceDB.DwfFrame;
            newDB.DxEval = sourceDB.DxEval;
            newDB.Facetres = sourceDB.Facetres;
            newDB.Filletrad = sourceDB.Filletrad;
            newDB.Fillmode = sourceDB.Fillmode;
            newDB.HaloGap = sourceDB.HaloGap;
            newDB.HideText = sourceDB.HideText;
            newDB.HpInherit = sourceDB.HpInherit;
            newDB.HpOrigin = sourceDB.HpOrigin;
            newDB.HyperlinkBase = sourceDB.HyperlinkBase;
            newDB.Indexctl = sourceDB.Indexctl;
            newDB.Insunits = sourceDB.Insunits;
            newDB.Interferecolor = sourceDB.Interferecolor;
            newDB.IntersectColor = sourceDB.IntersectColor;
            newDB.IntersectDisplay = sourceDB.IntersectDisplay;
            newDB.Isolines = sourceDB.Isolines;
            newDB.Latitude = sourceDB.Latitude;
            newDB.LayerEval = sourceDB.LayerEval;
            newDB.LayerNotify = sourceDB.LayerNotify;
            newDB.LightGlyphDisplay = sourceDB.LightGlyphDisplay;
            newDB.LightingUnits = sourceDB.LightingUnits;
            newDB.LightsInBlocks = sourceDB.LightsInBlocks;
            newDB.Limcheck = sourceDB.Limcheck;
            newDB.LineWeightDisplay = sourceDB.LineWeightDisplay;
            newDB.LoftAng1 = sourceDB.LoftAng1;
            newDB.LoftAng2 = sourceDB.LoftAng2;
            newDB.LoftMag1 = sourceDB.LoftMag1;
            newDB.LoftMag2 = sourceDB.LoftMag2;
            newDB.LoftNormals = sourceDB.LoftNormals;
            newDB.LoftParam = sourceDB.LoftParam;
            newDB.Longitude = sourceDB.Longitude;
            newDB.Lunits = sourceDB.Lunits;
            newDB.Luprec = sourceDB.Luprec;
            newDB.Maxactvp = sourceDB.Maxactvp;
            newDB.Measurement = sourceDB.Measurement;
            newDB.Mirrtext = sourceDB.Mirrtext;
            newDB.MsLtScale = sourceDB.MsLtScale;
            newDB.MsOleScale = sourceDB.MsOleScale;
            newDB.NorthDirection = sourceDB.NorthDirection;
            newDB.ObscuredColor = sourceDB.ObscuredColor;
            newDB.ObscuredLineType = sourceDB.ObscuredLineType;
            newDB.OleStartUp = sourceDB.OleStartUp;
            newDB.Orthomode = sourceDB.Orthomode;
            newDB.Pdmode = sourceDB.Pdmode;
            newDB.PlineEllipse = sourceDB.PlineEllipse;
            newDB.Plinegen = sourceDB.Plinegen;
            newDB.Plinewid = sourceDB.Plinewid;
            newDB.Saveproxygraphics = sourceDB.Saveproxygraphics;
            newDB.Psltscale = sourceDB.Psltscale;
            newDB.PsolHeight = sourceDB.PsolHeight;
            newDB.PsolWidth = sourceDB.PsolWidth;
            newDB.Qtextmode = sourceDB.Qtextmode;
            newDB.Regenmode = sourceDB.Regenmode;
            newDB.Shadedge = sourceDB.Shadedge;
            newDB.Shadedif = sourceDB.Shadedif;
            newDB.ShadowPlaneLocation = sourceDB.ShadowPlaneLocation;
            newDB.ShowHist = sourceDB.ShowHist;
            newDB.Sketchinc = sourceDB.Sketchinc;
            newDB.Skpoly = sourceDB.Skpoly;
            newDB.SolidHist = sourceDB.SolidHist;
            newDB.SortEnts = sourceDB.SortEnts;
            newDB.Splframe = sourceDB.Splframe;
            newDB.Splinesegs = sourceDB.Splinesegs;
            newDB.Splinetype = sourceDB.Splinetype;
            newDB.StepSize = sourceDB.StepSize;
            newDB.StepsPerSec = sourceDB.StepsPerSec;
            newDB.Surftab1 = sourceDB.Surftab1;
            newDB.Surftab2 = sourceDB.Surftab2;
            newDB.Surftype = sourceDB.Surftype;
            newDB.Surfu = sourceDB.Surfu;
            newDB.Surfv = sourceDB.Surfv;
            newDB.TimeZone = sourceDB.TimeZone;
            newDB.Tracewid = sourceDB.Tracewid;
            newDB.Treedepth = sourceDB.Treedepth;
            newDB.TStackAlign = sourceDB.TStackAlign;
            newDB.TstackSize = sourceDB.TstackSize;
            newDB.Unitmode = sourceDB.Unitmode;
            newDB.UpdateThumbnail = sourceDB.UpdateThumbnail;
            newDB.Visretain = sourceDB.Visretain;
            newDB.Worldview = sourceDB.Worldview;
            newDB.XclipFrame = sourceDB.XclipFrame;
            newDB.XrefEditEnabled = sourceDB.XrefEditEnabled;
            newDB.PdfFrame = sourceDB.PdfFrame;

            // The DatabaseHelper wrappers give access to four further variables. They are copied
            // by reading through a source wrapper and writing through a destination wrapper.
            DatabaseHelper newDBHelper = new DatabaseHelper (newDB);
            DatabaseHelper sourceDBHelper = new DatabaseHelper(sourceDB);

            newDBHelper.CDynDisplayMode = sourceDBHelper.CDynDisplayMode;
            newDBHelper.GeoMarkerVisibility = sourceDBHelper.GeoMarkerVisibility;
            newDBHelper.Mleaderscale = sourceDBHelper.Mleaderscale;
            newDBHelper.PreviewType = sourceDBHelper.PreviewType;
        }
        /// <summary>
        /// Copies display settings from the source's paper-space Viewport object, reached through
        /// PaperSpaceVportId, onto a viewport table record of targetDB. AnnoAllVisible is also set
        /// from the source's current layout. The source transaction stays open around the target
        /// transaction because the source viewport is read inside the inner loop.
        /// </summary>
        private void InitialSysvarsInVP (Database sourceDB, Database targetDB)
        {
            using (Transaction sourceTr = sourceDB.TransactionManager.StartTransaction())
            {
                // Opened read-only; its values are read inside the target transaction below, so
                // this object must stay valid until sourceTr ends.
                var sourceViewport = sourceTr.GetObject(sourceDB.PaperSpaceVportId, OpenMode.ForRead) as Viewport;

                // Computed with sourceTr because the helper inspects the source's current layout.
                // It is written to targetDB before the target transaction starts.
                targetDB.AnnoAllVisible = AnnotativeObjectVisibility.CurrentLayoutAnnoAllVisible(sourceDB, sourceTr);
                using (Transaction targetTr = targetDB.TransactionManager.StartTransaction())
                {
                    // The table and records are opened with forceOpenOnLockedLayer set to true and
                    // erased records excluded.
                    var eVportTable = targetTr.GetObject(targetDB.ViewportTableId, OpenMode.ForWrite, false, true) as ViewportTable;
                    // The loop updates just one record: it stops at the first entry that opens as
                    // a ViewportTableRecord, and any later records keep their own settings.
                    foreach (ObjectId eVportTableId in eVportTable)
                    {
                        var eVport = targetTr.GetObject (eVportTableId, OpenMode.ForWrite, false, true) as ViewportTableRecord;
                        if (eVport != null)
                        {
                            eVport.DefaultLightingOn = sourceViewport.DefaultLightingOn;
                            eVport.DefaultLightingType = sourceViewport.DefaultLightingType;
                            // Elevation is forced to 0 rather than copied, matching the zero
                            // Thickness set in InitialSpecialSysvars.
                            eVport.Elevation = 0;

                            eVport.GridMajor = sourceViewport.GridMajor;
                            eVport.GridAdaptive = sourceViewport.GridAdaptive;
                            eVport.GridBoundToLimits = sourceViewport.GridBoundToLimits;
                            eVport.GridSubdivisionRestricted = sourceViewport.GridSubdivisionRestricted;
                            eVport.GridFollow = sourceViewport.GridFollow;
                            // The source's GridOn flag drives the record's GridEnabled; the two
                            // classes use different names for the same switch.
                            eVport.GridEnabled = sourceViewport.GridOn;
                            // The grid spacing is rebuilt as a 2D point from the source
                            // increment's X and Y.
                            eVport.GridIncrements = new Point2d (sourceViewport.GridIncrement.X, sourceViewport.GridIncrement.Y);

                            eVport.Brightness = sourceViewport.Brightness;
                            eVport.Contrast = sourceViewport.Contrast;

                            // The tone operator values are assigned one field at a time through
                            // each side's ToneOperatorParameters property.
                            eVport.ToneOperatorParameters.Brightness = sourceViewport.ToneOperatorParameters.Brightness;
                            eVport.ToneOperatorParameters.Contrast = sourceViewport.ToneOperatorParameters.Contrast;
                            eVport.ToneOperatorParameters.ExteriorDaylight = sourceViewport.ToneOperatorParameters.ExteriorDaylight;
                            eVport.ToneOperatorParameters.MidTones = sourceViewport.ToneOperatorParameters.MidTones;

                            eVport.LensLength = sourceViewport.LensLength;

                            // Snap settings are copied as a group: angle, base, isometric pair
                            // (narrowed to short), on/off, isometric mode and increments, the
                            // increments rebuilt as a 2D point.
                            eVport.SnapAngle = sourceViewport.SnapAngle;
                            eVport.SnapBase = sourceViewport.SnapBasePoint;
                            eVport.SnapPair = (short) sourceViewport.SnapIsoPair;
                            eVport.SnapEnabled = sourceViewport.SnapOn;
                            eVport.IsometricSnapEnabled = sourceViewport.SnapIsometric;
                            eVport.SnapIncrements = new Point2d (sourceViewport.SnapIncrement.X, sourceViewport.SnapIncrement.Y);

                            // UCS follow mode and icon placement and visibility finish the
                            // per-record copy before the loop breaks.
                            eVport.UcsFollowMode = sourceViewport.UcsFollowModeOn;
                            eVport.IconAtOrigin = sourceViewport.UcsIconAtOrigin;
                            eVport.IconEnabled = sourceViewport.UcsIconVisible;

                            break;
                        }
                    }
                    // Both transactions commit, inner target first, because the using blocks are
                    // nested. sourceTr commits with nothing changed.
                    targetTr.Commit ();
                }
                sourceTr.Commit ();
            }
        }

        /// <summary>
        /// Sets variables that are forced to fixed values or taken from the layout, not from the
        /// source header. It runs after InitialSysvarsInDB, so these values are the ones left in
        /// effect.
        /// </summary>
        private void InitialSpecialSysvars (Database sourceDB, Database newDB)
        {
            // Insbase is reset to the origin rather than copied.
            newDB.Insbase = new Point3d (0.0, 0.0, 0.0);

            using (Transaction sourceTr = sourceDB.TransactionManager.StartTransaction())
            {
                // The layout's own limits, not the source drawing's model-space limits, become the
                // drawing limits of newDB. The cast assumes _layoutId names a Layout.
                var layout = sourceTr.GetObject(_layoutId, OpenMode.ForRead, false) as Layout;
                newDB.Limmin = layout.Limits.MinPoint;
                newDB.Limmax = layout.Limits.MaxPoint;

                sourceTr.Commit ();
            }

            // Ltscale is copied here rather than in the bulk list; it is placed before the
            // TileMode switch below.
            newDB.Ltscale = sourceDB.Ltscale;
            // Thickness is forced to 0 so new objects in the exported drawing start flat.
            newDB.Thickness = 0.0;

            // This will automatically change the variable cvport. This is the reason why
            // we do this here instead of using it at the start. New database have that value
            // set to 0.
            newDB.TileMode = true;
            // The plot style mode is changed only when the two databases differ, and then through
            // DatabaseHelper.SetPlotStyleMode rather than a direct assignment.
            if (newDB.PlotStyleMode != sourceDB.PlotStyleMode)
            {
                DatabaseHelper.SetPlotStyleMode(newDB, sourceDB.PlotStyleMode);
            }

            // Setting the cannoscale to x:x (1:1)
            AnnoObjectHandler.SetCurrentAnnotationScale("1:1",
                                                        newDB, true);
        }

        /// <summary>
        /// Applies the source layout's plot settings to the destination layout named "MODEL".
        /// Settings that have validator setters go through PlotSettingsValidator, and the rest are
        /// assigned directly on the upgraded layout. The destination transaction commits even when
        /// no model layout was found.
        /// </summary>
        private void InitialPlotSettingsInDB (Database sourceDB, Database newDB)
        {
            using (Transaction sourceTr = sourceDB.TransactionManager.StartTransaction())
            using (Transaction targetTr = newDB.TransactionManager.StartTransaction ())
            {
                var sourceLayout = sourceTr.GetObject (_layoutId, OpenMode.ForRead) as Layout;
                // The layout dictionary of newDB is walked to find its model layout, since the
                // source layout id cannot be used in newDB.
                var targetDict = targetTr.GetObject(newDB.LayoutDictionaryId, OpenMode.ForRead) as DBDictionary;
                if (targetDict != null)
                {
                    // here we can change the layout settings which are read only for us

                    var psv = PlotSettingsValidator.Current;
                    // With no current validator, the method returns and both transactions are
                    // disposed without commit, so no plot settings are changed.
                    if (psv == null)
                        return;

                    foreach (DBDictionaryEntry de in targetDict)
                    {
                        var targetLayout = targetTr.GetObject(de.Value, OpenMode.ForRead) as Layout;
                        // The name is compared in upper case, so "Model" and "MODEL" both match.
                        if ((targetLayout != null) && (targetLayout.LayoutName.ToUpper() == "MODEL"))
                        {
                            // The layout was opened for read while enumerating and is upgraded
                            // only once it is the model layout, so other layouts are never opened
                            // for write.
                            targetLayout.UpgradeOpen ();

                            try
                            {
                                // Centering, origin and rotation go through the validator first,
                                // before the plain properties are copied.
                                psv.SetPlotCentered(targetLayout, sourceLayout.PlotCentered);
                                psv.SetPlotOrigin(targetLayout, sourceLayout.PlotOrigin);
                                psv.SetPlotRotation(targetLayout, sourceLayout.PlotRotation);
                                targetLayout.PlotPlotStyles = sourceLayout.PlotPlotStyles;
                                targetLayout.PlotViewportBorders = sourceLayout.PlotViewportBorders;
                                targetLayout.PrintLineweights = sourceLayout.PrintLineweights;
                                targetLayout.ScaleLineweights = sourceLayout.ScaleLineweights;
                                targetLayout.ShadePlot = sourceLayout.ShadePlot;
                                targetLayout.ShadePlotCustomDpi = sourceLayout.ShadePlotCustomDpi;
                                targetLayout.ShadePlotResLevel = sourceLayout.ShadePlotResLevel;
                                targetLayout.ShowPlotStyles = sourceLayout.ShowPlotStyles;
                                targetLayout.DrawViewportsFirst = sourceLayout.DrawViewportsFirst;
                                // The style sheet is set through the validator, before the device
                                // and media call below.
                                psv.SetCurrentStyleSheet(targetLayout, sourceLayout.CurrentStyleSheet);
                                // To do this correctly, the device and canonical media name need to be
                                // set together.
                                psv.SetPlotConfigurationName(targetLayout, sourceLayout.PlotConfigurationName,
                                                             sourceLayout.CanonicalMediaName);
                                // Processing ends after the first model layout is updated.
                                break;
                            }
                            catch (Exception ex)
                            {
                                // Only AutoCAD runtime exceptions (the Exception alias) are caught
                                // here; any other exception type propagates. A caught failure
                                // stops the remaining settings, but those already applied are kept
                                // by the commit below.
                                ex.ToString();
                                break;
                            }
                        }
                    }
                }
                // The commit keeps whatever settings were applied before a break or a caught
                // exception.
                targetTr.Commit ();
            }
        }

        /// <summary>
        /// Makes the destination layer named CLayerName current. The lookup happens inside a
        /// transaction, but Clayer is assigned only after it ends.
        /// </summary>
        private void SetCurrentLayer (Database newDB)
        {
            ObjectId  currentLayer = ObjectId.Null;
            using (Transaction targetTr = newDB.TransactionManager.StartTransaction ())
            {
                // The layer table is opened without erased records and with forceOpenOnLockedLayer
                // set to true.
                var newLayerTbl = targetTr.GetObject(newDB.LayerTableId, OpenMode.ForRead, false, true) as LayerTable;
                // A missing layer name leaves currentLayer null, which the check below uses to
                // skip the assignment.
                if (newLayerTbl.Has(CLayerName))
                {
                    currentLayer = newLayerTbl[CLayerName];
                }
                targetTr.Commit ();
            }

            // When no layer matched, newDB.Clayer keeps the value it had before.
            if (currentLayer.IsNull == false)
                newDB.Clayer = currentLayer;
        }

        /// <summary>
        /// Returns the name of the source's current layer by opening the record that
        /// sourceDB.Clayer points to. The transaction only reads and is committed before the name
        /// is returned.
        /// </summary>
        private String GetCLayerName (Database sourceDB)
        {
            String currentLayerName = null;
            using (Transaction sourceTr = sourceDB.TransactionManager.StartTransaction())
            {
                // Opened with forceOpenOnLockedLayer so a locked current layer can still be read.
                var layerTableRecord = sourceTr.GetObject(sourceDB.Clayer, OpenMode.ForRead, false, true) as LayerTableRecord;
                currentLayerName = layerTableRecord.Name;

                sourceTr.Commit ();
            }

            return currentLayerName;
        }

        private void CopyDefaultLayerProperties (Database srcDb, Database dstDb)
        {
            // AutoCAD resets some layer properties when it creates a new database,
            // such as the linetype object of layer 0. To conserve the memory of 
            // the extractor, it adds and deletes a temporary layer for each layout 
            // being extracted instead of adding the temp layer to the newDb during initialization.
            // Since this is the last layer to be accessed before it is deleted, 
            // it does not hold a reference on those layer-attached objects.
            // To prevent AutoCAD from purging the modified layer properties during
            // destructor I am copying the Layer0 and LayerDefpoint properties
            // at the end of each layout extraction. 
            using (var srcTr = srcDb.TransactionManager.StartTransaction())
            {
                // A single source transaction serves both layer copies; each call below opens its
                // own destination transaction.
                var srcLayerTbl = srcTr.GetObject(srcDb.LayerTableId, OpenMode.ForRead) as LayerTable;
                // If the layer table cannot be opened as a LayerTable, neither layer is copied.
                if (srcLayerTbl == null)
                    return;

                // Layer 0 and Defpoints are handled by name. Each is copied only when the source
                // has it, and CopyLayerProperties also checks that the destination has it.
                if (srcLayerTbl.Has(SymbolUtilityServices.LayerZeroName))
                {
                    string lyrName = SymbolUtilityServices.LayerZeroName;
                    CopyLayerProperties(srcLayerTbl[lyrName], srcTr, lyrName, dstDb);
                }

                if (srcLayerTbl.Has(SymbolUtilityServices.LayerDefpointsName))
                {
                    string lyrName = SymbolUtilityServices.LayerDefpointsName;
                    CopyLayerProperties(srcLayerTbl[lyrName], srcTr, lyrName, dstDb);
                }
            }
        }

        /// <summary>
        /// Copies display, plot and linetype properties of one named layer from the source record
        /// into the same-named destination layer. srcTrans must be an open transaction of the
        /// database that owns srcLyrId. Any return before Commit disposes dstTr uncommitted, which
        /// discards changes already made to the destination record.
        /// </summary>
        private void CopyLayerProperties(ObjectId srcLyrId, Transaction srcTrans, string lyrName, Database dstDb)
        {
            using (var dstTr = dstDb.TransactionManager.StartTransaction())
            {
                // Modify Layer properties for the new db
                var dstLayerTbl = dstTr.GetObject(dstDb.LayerTableId, OpenMode.ForRead) as LayerTable;
                if (dstLayerTbl == null)
                    return;
                if (!dstLayerTbl.Has(lyrName))
                    return;

                // The destination layer is opened for write only after both the table and the name
                // have been confirmed.
                var dstLyrTblRec = dstTr.GetObject(dstLayerTbl[lyrName], OpenMode.ForWrite) as LayerTableRecord;
                if (dstLyrTblRec == null)
                    return;

                var srcLyrTblRec = srcTrans.GetObject(srcLyrId, OpenMode.ForRead) as LayerTableRecord;
                if (srcLyrTblRec == null)
                    return;

                // Colour, lineweight, description and state flags (frozen, locked, hidden, off,
                // viewport default, plottable) are copied straight across.
                dstLyrTblRec.Color = srcLyrTblRec.Color;
                dstLyrTblRec.LineWeight = srcLyrTblRec.LineWeight;
                dstLyrTblRec.Description = srcLyrTblRec.Description;
                dstLyrTblRec.IsFrozen = srcLyrTblRec.IsFrozen;
                dstLyrTblRec.IsLocked = srcLyrTblRec.IsLocked;
                dstLyrTblRec.IsHidden = srcLyrTblRec.IsHidden;
                dstLyrTblRec.IsOff = srcLyrTblRec.IsOff;
                dstLyrTblRec.ViewportVisibilityDefault = srcLyrTblRec.ViewportVisibilityDefault;
                dstLyrTblRec.IsPlottable = srcLyrTblRec.IsPlottable;

                // PlotStyleName is copied only when the destination's PlotStyleMode is false.
                // InitialSpecialSysvars has already aligned that mode with the source.
                if (!(dstDb.PlotStyleMode))
                    dstLyrTblRec.PlotStyleName = srcLyrTblRec.PlotStyleName;

                var dstLinetypeTbl = dstTr.GetObject(dstDb.LinetypeTableId, OpenMode.ForRead) as LinetypeTable;
                if (dstLinetypeTbl == null)
                    return;

                // The layer's linetype is re-pointed by name. For example, if the source layer 0
                // uses "DASHED" and the destination table has "DASHED", the layer gets the
                // destination id; otherwise it keeps its current linetype.
                ObjectId targetid = srcLyrTblRec.LinetypeObjectId;
                if (targetid.IsValid && (targetid.IsErased == false))
                {
                    using (var btr = srcTrans.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                    {
                        if (dstLinetypeTbl.Has(btr.Name))
                            dstLyrTblRec.LinetypeObjectId = dstLinetypeTbl[btr.Name];
                    }
                }

                // The commit sits after the linetype step, so a missing destination linetype table
                // cancels the property changes above.
                dstTr.Commit();
            }
        }

        /// <summary>
        /// Clones the text style, linetype and dimension style tables from srcDb into dstDb using
        /// WblockCloneObjects. Text styles and linetypes come before dimension styles, which can
        /// reference both. Text styles already present in dstDb are then refreshed field by field
        /// from their source counterparts.
        /// </summary>
        private void CopyOtherTableItems(Database srcDb, Database dstDb)
        {
            using (Transaction srcTrans = srcDb.TransactionManager.StartTransaction())
            using (Transaction dstTrans = dstDb.TransactionManager.StartTransaction())
            {
                // Holds the destination's text style ids as they were before cloning. These are
                // the records that the Ignore clone leaves in place and that the loop below
                // updates.
                ObjectIdCollection idCollection = new ObjectIdCollection();

                var dstTextStyleTbl = dstTrans.GetObject(dstDb.TextStyleTableId, OpenMode.ForRead) as TextStyleTable;
                if (dstTextStyleTbl != null)
                {
                    foreach (ObjectId objId in dstTextStyleTbl)
                        idCollection.Add(objId);
                }

                var srcTextStyleTbl = srcTrans.GetObject(srcDb.TextStyleTableId, OpenMode.ForRead) as TextStyleTable;
                if (srcTextStyleTbl != null)
                {
                    // TextStyleTable
                    ObjectIdCollection ids = new ObjectIdCollection();
                    // Every source text style id is collected, so the clone covers the whole
                    // table.
                    foreach (ObjectId objId in srcTextStyleTbl)
                        ids.Add(objId);

                    using (IdMapping map = new IdMapping())
                    {
                        // With DuplicateRecordCloning.Ignore, same-named styles already in dstDb
                        // are kept rather than replaced, and new names are added as clones.
                        dstDb.WblockCloneObjects(ids, dstDb.TextStyleTableId, map, DuplicateRecordCloning.Ignore, false);

                        // For each pre-existing destination style, the map is searched for a pair
                        // whose Value is that id; its Key is the source style mapped onto it.
                        foreach (ObjectId objId in idCollection)
                        {
                            ObjectId sourceId = ObjectId.Null;

                            // A linear scan of the whole map is done for each destination style,
                            // so the work grows with the product of the two counts.
                            foreach (IdPair pair in map)
                            {
                                if (pair.Value == objId)
                                {
                                    sourceId = pair.Key;
                                    break;
                                }
                            }

                            // A destination style with no source pair exists only in dstDb and is
                            // left untouched.
                            if (sourceId.IsNull == false)
                            {
                                var targetStyle = dstTrans.GetObject(objId, OpenMode.ForWrite) as TextStyleTableRecord;
                                if (targetStyle == null)
                                    continue;

                                var sourceStyle = srcTrans.GetObject(sourceId, OpenMode.ForRead) as TextStyleTableRecord;
                                if (sourceStyle == null)
                                    continue;
                                // Setting Font can fail with InvalidInput. That status is ignored
                                // and the remaining properties are still copied, while any other
                                // error status is rethrown.
                                try
                                {
                                    targetStyle.Font = sourceStyle.Font;
                                }
                                catch (Exception ex)
                                {
                                    // no problem if this fails
                                    if (ex.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput)
                                        throw ex;
                                }
                                // Name and font file names are copied after Font, so the record
                                // ends with the source's file settings even when the Font
                                // assignment was rejected.
                                targetStyle.Name = sourceStyle.Name;
                                targetStyle.FileName = sourceStyle.FileName;
                                targetStyle.BigFontFileName = sourceStyle.BigFontFileName;
                                targetStyle.IsShapeFile = sourceStyle.IsShapeFile;
                                targetStyle.IsVertical = sourceStyle.IsVertical;
                                targetStyle.TextSize = sourceStyle.TextSize;
                                // PriorSize is copied only when the source value is positive; zero
                                // or negative leaves the destination value.
                                if (sourceStyle.PriorSize > 0)
                                {
                                    targetStyle.PriorSize = sourceStyle.PriorSize;
                                }
                                    
                                targetStyle.XScale = sourceStyle.XScale;
                                targetStyle.ObliquingAngle = sourceStyle.ObliquingAngle;
                                // FlagBits and Annotative are written last, after the individual
                                // shape, vertical and size properties.
                                targetStyle.FlagBits = sourceStyle.FlagBits;
                                targetStyle.Annotative = sourceStyle.Annotative;
                            }
                        }
                    }
                }

                // Linetype
                var srcLinetypeTbl = srcTrans.GetObject(srcDb.LinetypeTableId, OpenMode.ForRead) as LinetypeTable;
                if (srcLinetypeTbl != null)
                {
                    ObjectIdCollection ids = new ObjectIdCollection();
                    // All source linetypes are cloned into the destination linetype table. With
                    // Ignore, linetypes whose names already exist in dstDb keep their destination
                    // definitions.
                    foreach (ObjectId objId in srcLinetypeTbl)
                        ids.Add(objId);

                    using (IdMapping map = new IdMapping())
                    {
                        dstDb.WblockCloneObjects(ids, dstDb.LinetypeTableId, map, DuplicateRecordCloning.Ignore, false);
                    }
                }

                // dimstyles
                var srcDimStyleTbl = srcTrans.GetObject(srcDb.DimStyleTableId, OpenMode.ForRead) as DimStyleTable;
                if (srcDimStyleTbl != null)
                {
                    ObjectIdCollection ids = new ObjectIdCollection();
                    // Every dimension style id goes into the clone list, including ones that
                    // cannot be opened as DimStyleTableRecord; those only skip the block loading
                    // below.
                    foreach (ObjectId objId in srcDimStyleTbl)
                    {
                        ids.Add(objId);

                        var srcDs = srcTrans.GetObject(objId, OpenMode.ForRead) as DimStyleTableRecord;
                        if (srcDs == null)
                            continue;

                        // The arrow blocks a style uses are loaded before the clone. Dimblk1 and
                        // Dimblk2 are loaded only when they differ from Dimblk, so a style using
                        // one block for all three loads it once.
                        ForceDimblkContentsOffDisk(srcDs.Dimblk, srcTrans);
                        if (srcDs.Dimblk != srcDs.Dimblk1)
                        {
                            ForceDimblkContentsOffDisk(srcDs.Dimblk1, srcTrans);
                        }
                        if ((srcDs.Dimblk != srcDs.Dimblk2))
                        {
                            ForceDimblkContentsOffDisk(srcDs.Dimblk2, srcTrans);
                        }
                    }

                    using (IdMapping map = new IdMapping())
                    {
                        // DuplicateRecordCloning.Replace overwrites same-named destination styles,
                        // such as a default style present in both, with the source definition.
                        dstDb.WblockCloneObjects(ids, dstDb.DimStyleTableId, map, DuplicateRecordCloning.Replace, false);
                    }                    
                }                

                // The destination commits first, then the source; the source transaction holds
                // only reads.
                dstTrans.Commit();
                srcTrans.Commit();
            }
        }


        /// <summary>
        /// A null id or an id that is not a BlockTableRecord returns at once.
        /// </summary>
        private void ForceDimblkContentsOffDisk (ObjectId  btrid, Transaction trans)
        {
            // This is a workaround as we can not assume the block is opened
            // in the same transaction as the dimension
            // It forces libdwg to load the blockcontents from disk, if they
            // are not resident.
            if (btrid.IsNull) return;

            var btr = trans.GetObject(btrid, OpenMode.ForRead) as BlockTableRecord;
            if (btr == null) return;

            // Starting the enumeration is the whole effect: no entry is read, and the loop leaves
            // on its first pass.
            foreach (ObjectId id in btr)
            {
                break;
            }
            return;
        }

        /// <summary>
        /// Copies dimension style properties field by field from a source record to a destination
        /// record. Linetype and text style ids are re-pointed by name into the destination's
        /// tables. Both transactions must be open, and the destination record must be open for
        /// write. If either destination table cannot be opened, the method returns before changing
        /// anything.
        /// </summary>
        private void SetDimStyle(Transaction srcTrans, Transaction dstTrans,
            DimStyleTableRecord dstDimStyleBtr, DimStyleTableRecord srcDimStyleBtr)
        {
            // The destination database is taken from the record itself, so its tables are found
            // without a separate database argument.
            Database db = dstDimStyleBtr.Database;

            var dstTextStyleTbl = dstTrans.GetObject(db.TextStyleTableId, OpenMode.ForRead) as TextStyleTable;
            if (dstTextStyleTbl == null)
                return;

            var dstLinetypeTbl = dstTrans.GetObject(db.LinetypeTableId, OpenMode.ForRead) as LinetypeTable;
            if (dstLinetypeTbl == null)
                return;

            // Numeric, boolean and colour dimension settings are assigned straight across.
            dstDimStyleBtr.Dimadec = srcDimStyleBtr.Dimadec;
            dstDimStyleBtr.Dimalt = srcDimStyleBtr.Dimalt;

            dstDimStyleBtr.Dimaltd = srcDimStyleBtr.Dimaltd;
            dstDimStyleBtr.Dimaltf = srcDimStyleBtr.Dimaltf;

            dstDimStyleBtr.Dimaltrnd = srcDimStyleBtr.Dimaltrnd;
            dstDimStyleBtr.Dimalttd = srcDimStyleBtr.Dimalttd;
            dstDimStyleBtr.Dimalttz = srcDimStyleBtr.Dimalttz;
            dstDimStyleBtr.Dimaltu = srcDimStyleBtr.Dimaltu;
            dstDimStyleBtr.Dimaltz = srcDimStyleBtr.Dimaltz;

            dstDimStyleBtr.Dimapost = srcDimStyleBtr.Dimapost;
            dstDimStyleBtr.Dimarcsym = srcDimStyleBtr.Dimarcsym;
            dstDimStyleBtr.Dimasz = srcDimStyleBtr.Dimasz;
            dstDimStyleBtr.Dimatfit = srcDimStyleBtr.Dimatfit;
            dstDimStyleBtr.Dimaunit = srcDimStyleBtr.Dimaunit;
            dstDimStyleBtr.Dimazin = srcDimStyleBtr.Dimazin;

            dstDimStyleBtr.Dimcen = srcDimStyleBtr.Dimcen;

            dstDimStyleBtr.Dimclrd = srcDimStyleBtr.Dimclrd;
            dstDimStyleBtr.Dimclre = srcDimStyleBtr.Dimclre;
            dstDimStyleBtr.Dimclrt = srcDimStyleBtr.Dimclrt;
            dstDimStyleBtr.Dimdec = srcDimStyleBtr.Dimdec;
            dstDimStyleBtr.Dimdle = srcDimStyleBtr.Dimdle;
            dstDimStyleBtr.Dimdli = srcDimStyleBtr.Dimdli;

            dstDimStyleBtr.Dimdsep = srcDimStyleBtr.Dimdsep;

            dstDimStyleBtr.Dimexe = srcDimStyleBtr.Dimexe;
            dstDimStyleBtr.Dimexo = srcDimStyleBtr.Dimexo;
            dstDimStyleBtr.Dimfrac = srcDimStyleBtr.Dimfrac;

            dstDimStyleBtr.Dimfxlen = srcDimStyleBtr.Dimfxlen;
            dstDimStyleBtr.DimfxlenOn = srcDimStyleBtr.DimfxlenOn;

            dstDimStyleBtr.Dimgap = srcDimStyleBtr.Dimgap;
            dstDimStyleBtr.Dimjogang = srcDimStyleBtr.Dimjogang;
            dstDimStyleBtr.Dimjust = srcDimStyleBtr.Dimjust;
            dstDimStyleBtr.Dimldrblk = srcDimStyleBtr.Dimldrblk;
            dstDimStyleBtr.Dimlfac = srcDimStyleBtr.Dimlfac;
            dstDimStyleBtr.Dimlim = srcDimStyleBtr.Dimlim;

            // The three linetype references are mapped by name one at a time. Each unmatched or
            // invalid source id leaves that destination field unchanged.
            ObjectId targetid = srcDimStyleBtr.Dimltex1;
            if (targetid.IsValid && (targetid.IsErased == false))
            {
                using (var btr = srcTrans.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                {
                    if (dstLinetypeTbl.Has(btr.Name))
                        dstDimStyleBtr.Dimltex1 = dstLinetypeTbl[btr.Name];
                }
            }

            targetid = srcDimStyleBtr.Dimltex2;
            if (targetid.IsValid && (targetid.IsErased == false))
            {
                using (var btr = srcTrans.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                {
                    if (dstLinetypeTbl.Has(btr.Name))
                        dstDimStyleBtr.Dimltex2 = dstLinetypeTbl[btr.Name];
                }
            }

            targetid = srcDimStyleBtr.Dimltype;
            if (targetid.IsValid && (targetid.IsErased == false))
            {
                using (var btr = srcTrans.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                {
                    if (dstLinetypeTbl.Has(btr.Name))
                        dstDimStyleBtr.Dimltype = dstLinetypeTbl[btr.Name];
                }
            }

            // The plain-value copy continues with units, lineweights, suffix text and rounding.
            dstDimStyleBtr.Dimlunit = srcDimStyleBtr.Dimlunit;
            dstDimStyleBtr.Dimlwd = srcDimStyleBtr.Dimlwd;
            dstDimStyleBtr.Dimlwe = srcDimStyleBtr.Dimlwe;
            dstDimStyleBtr.Dimpost = srcDimStyleBtr.Dimpost;
            dstDimStyleBtr.Dimrnd = srcDimStyleBtr.Dimrnd;

            // Suppression, scale, fit and text placement settings are copied directly.
            dstDimStyleBtr.Dimsah = srcDimStyleBtr.Dimsah;
            dstDimStyleBtr.Dimscale = srcDimStyleBtr.Dimscale;
            dstDimStyleBtr.Dimsd1 = srcDimStyleBtr.Dimsd1;
            dstDimStyleBtr.Dimsd2 = srcDimStyleBtr.Dimsd2;
            dstDimStyleBtr.Dimse1 = srcDimStyleBtr.Dimse1;
            dstDimStyleBtr.Dimse2 = srcDimStyleBtr.Dimse2;

            dstDimStyleBtr.Dimsoxd = srcDimStyleBtr.Dimsoxd;
            dstDimStyleBtr.Dimtad = srcDimStyleBtr.Dimtad;
            dstDimStyleBtr.Dimtdec = srcDimStyleBtr.Dimtdec;
            dstDimStyleBtr.Dimtfac = srcDimStyleBtr.Dimtfac;
            dstDimStyleBtr.Dimtfill = srcDimStyleBtr.Dimtfill;
            dstDimStyleBtr.Dimtfillclr = srcDimStyleBtr.Dimtfillclr;

            dstDimStyleBtr.Dimtih = srcDimStyleBtr.Dimtih;
            dstDimStyleBtr.Dimtix = srcDimStyleBtr.Dimtix;
            dstDimStyleBtr.Dimtm = srcDimStyleBtr.Dimtm;
            dstDimStyleBtr.Dimtmove = srcDimStyleBtr.Dimtmove;
            dstDimStyleBtr.Dimtofl = srcDimStyleBtr.Dimtofl;
            dstDimStyleBtr.Dimtoh = srcDimStyleBtr.Dimtoh;
            dstDimStyleBtr.Dimtol = srcDimStyleBtr.Dimtol;
            dstDimStyleBtr.Dimtolj = srcDimStyleBtr.Dimtolj;
            dstDimStyleBtr.Dimtp = srcDimStyleBtr.Dimtp;
            dstDimStyleBtr.Dimtsz = srcDimStyleBtr.Dimtsz;
            dstDimStyleBtr.Dimtvp = srcDimStyleBtr.Dimtvp;

            // The dimension text style is mapped by name into the destination's text style table,
            // with the same validity checks as the linetypes.
            targetid = srcDimStyleBtr.Dimtxsty;
            if (targetid.IsValid && (targetid.IsErased == false))
            {
                using (var btr = srcTrans.GetObject(targetid, OpenMode.ForRead) as SymbolTableRecord)
                {
                    if (dstTextStyleTbl.Has(btr.Name))
                        dstDimStyleBtr.Dimtxsty = dstTextStyleTbl[btr.Name];
                }
            }

            // The text height and zero-suppression values close the copy.
            dstDimStyleBtr.Dimtxt = srcDimStyleBtr.Dimtxt;
            dstDimStyleBtr.Dimtzin = srcDimStyleBtr.Dimtzin;
            dstDimStyleBtr.Dimupt = srcDimStyleBtr.Dimupt;
            dstDimStyleBtr.Dimzin = srcDimStyleBtr.Dimzin;
        }


        /// <summary>
        /// Sets a text height override on a cloned dimension from the text actually drawn in the
        /// source dimension's block. It does so only when the dimension's text style has TextSize
        /// 0, since otherwise the style fixes the height. clonedDim must be writable in dstTrans,
        /// because Dimtxt is assigned on it. Example: source Dimtxt 2.5, Dimscale 10, drawn MText
        /// height 30; |25 − 30| ≥ 0.000005, so clonedDim.Dimtxt becomes 30 / 10 = 3.0.
        /// </summary>
        public static void AdjustDimensionHeight (ObjectId srcObjId, Dimension clonedDim, Transaction dstTrans, double customScale)
        {
            if ((null == clonedDim) || (srcObjId.IsNull)) return;

            ObjectId tsId = clonedDim.TextStyleId;
            // A null, erased or effectively erased text style means there is no style to check, so
            // nothing is changed.
            if ((tsId.IsNull) || (tsId.IsErased) || (tsId.IsEffectivelyErased))
                return;

            var ts = dstTrans.GetObject(tsId, OpenMode.ForRead) as TextStyleTableRecord;
            // Any nonzero TextSize ends the method. ResetDimStyleText zeros sizes on the text
            // styles of destination dimension styles so that they pass this check.
            if (ts.TextSize != 0) return;

            // The dimension style is only required to exist; none of its values are read.
            var ds = dstTrans.GetObject(clonedDim.DimensionStyle, OpenMode.ForRead) as DimStyleTableRecord;
            if (null == ds)
                return;

            // The source transaction is started on the database that owns srcObjId. It is disposed
            // uncommitted because it only reads.
            using (Transaction srcTrans = srcObjId.Database.TransactionManager.StartTransaction())
            {
                Dimension srcDim = srcTrans.GetObject(srcObjId, OpenMode.ForRead, false, true) as Dimension;
                if (srcDim == null)
                    return;

                ObjectId blkTableId = srcDim.DimBlockId;
                // DimBlockId is the block holding the source dimension's drawn geometry; without a
                // live block there is no text to measure.
                if (blkTableId.IsNull || blkTableId.IsErased || blkTableId.IsEffectivelyErased)
                    return;

                BlockTableRecord srcDimBlock = srcTrans.GetObject(blkTableId, OpenMode.ForRead, false, true) as BlockTableRecord;
                if (srcDimBlock == null)
                    return;

                // Every live entity in the block is checked. If several text entities differ, the
                // last one visited sets the final Dimtxt.
                foreach (ObjectId id in srcDimBlock)
                {
                    if (id.IsNull || id.IsErased || id.IsEffectivelyErased)
                        continue;

                    Entity ent = srcTrans.GetObject(id, OpenMode.ForRead, false, true) as Entity;
                    if (ent == null)
                        continue;
                    // use mText ovveride as a source
                    double dimscale = srcDim.Dimscale < 0.000005 ? 1.0 : srcDim.Dimscale;
                    // A Dimscale below 0.000005, including 0, is treated as 1, so the division
                    // below never uses zero. For MText, the drawn TextHeight is compared with
                    // Dimtxt times that scale.
                    if (ent is MText)
                    {
                        MText mtext = ent as MText;

                        if (mtext == null)
                            continue;
                        // Heights within 0.000005 of the expected value count as equal and leave
                        // Dimtxt unchanged.
                        if (Math.Abs(srcDim.Dimtxt * dimscale - mtext.TextHeight) >= 0.000005)
                            clonedDim.Dimtxt = mtext.TextHeight / dimscale;
                    }

                    // Single-line text is handled the same way as MText, using its Height.
                    if (ent is DBText)
                    {
                        DBText dbText = ent as DBText;
                        if ((dbText != null) && (Math.Abs(srcDim.Dimtxt * dimscale - dbText.Height) >= 0.000005))
                            clonedDim.Dimtxt = dbText.Height / dimscale;
                    }
                }
            }
        }

        /// <summary>
        /// Sets TextSize to 0 on each text style referenced by a destination dimension style's
        /// Dimtxsty. Text height is then no longer fixed by the style. A text style shared by
        /// several dimension styles is zeroed on its first visit and skipped on later ones.
        /// </summary>
        public void ResetDimStyleText (Database targetDb)
        {
            using (Transaction dstTrans = targetDb.TransactionManager.StartTransaction())
            {
                var dstDimStyleTbl = dstTrans.GetObject(targetDb.DimStyleTableId, OpenMode.ForRead) as DimStyleTable;
                // If the table cannot be opened, the transaction is disposed uncommitted and no
                // style changes.
                if (dstDimStyleTbl == null)
                    return;

                foreach (ObjectId objId in dstDimStyleTbl)
                {
                    if (objId.IsNull || objId.IsErased || objId.IsEffectivelyErased)
                        continue;

                    DimStyleTableRecord ds = dstTrans.GetObject(objId, OpenMode.ForRead) as DimStyleTableRecord;
                    if (ds == null)
                        continue;

                    // A dimension style with a null text style is skipped.
                    ObjectId ts = ds.Dimtxsty;
                    if (ts.IsNull)
                        continue;

                    // The style is opened for write before its size is checked, so styles already
                    // at 0 are opened but not modified.
                    TextStyleTableRecord tsr = dstTrans.GetObject(ts, OpenMode.ForWrite) as TextStyleTableRecord;
                    if ((tsr == null) || (tsr.TextSize == 0))
                        continue;
                   
                    tsr.TextSize = 0.0;
                }

                dstTrans.Commit();
            }
        }

        /// <summary>
        /// Regenerates the dimension block of every live dimension in model space of targetDb. This
        /// makes earlier style and Dimtxt changes appear in the drawn geometry. Dimensions inside
        /// other blocks or in paper space are not touched.
        /// </summary>
        public void UpdateAllDimensions (Database targetDb)
        {
            using (Transaction dstTrans = targetDb.TransactionManager.StartTransaction())
            {
                // Only the model space record is walked; other block table records are not
                // visited.
                ObjectId ms = SymbolUtilityServices.GetBlockModelSpaceId(targetDb);
                BlockTableRecord msBtr = dstTrans.GetObject(ms, OpenMode.ForRead, false) as BlockTableRecord;
                foreach (ObjectId id in msBtr)
                {
                    // According to the documentation all entities could be contained
                    // in the modelspace and these instancess need to be checked
                    if (id.IsErased || id.IsEffectivelyErased)
                        continue;
                    
                    // Each entity is first opened for read to test its type, and only dimensions
                    // are reopened for write below.
                    Entity ent = dstTrans.GetObject(id, OpenMode.ForRead, false, true) as Entity;
                    if (ent == null)
                        continue;

                    Dimension dim = ent as Dimension;
                    if (dim == null)
                        continue;

                    var dimToAdjust = dstTrans.GetObject(id, OpenMode.ForWrite, false, true) as Dimension;
                    // RecomputeDimensionBlock is called with true for each writable dimension, and
                    // the single commit below keeps all the rebuilt blocks.
                    if (dimToAdjust != null)
                            dimToAdjust.RecomputeDimensionBlock(true);
                }
                dstTrans.Commit();
            }
        }

        private void CopyDictionaryItems(Database srcDb, Database dstDb)
        {
            // In older AutoCAD versions there are problems in setting PSTYLE or MLINESTYLE
            // MLineStyle uses LineType id, so they should be transfered after the linetype process
            // MLeaderStyle uses Text and Block info (for ArrowSymbol and Block), so we must transfer after Text and Block
            // TableStyle uses TextStyles, so transfer after that transfers.

            using (Transaction srcTrans = srcDb.TransactionManager.StartTransaction())
            using (Transaction dstTrans = dstDb.TransactionManager.StartTransaction())
            {
                // PlotStyleNameDictionary
                if (srcDb.PlotStyleNameDictionaryId.IsNull == false)
                {
                    // The plot style name dictionary is cloned only when both databases have one.
                    if (dstDb.PlotStyleNameDictionaryId.IsNull == false)
                    {
                        // Entries are cloned with Ignore, so names already in the destination keep
                        // their destination objects.
                        CloneSingleDictionary (srcTrans, srcDb.PlotStyleNameDictionaryId, dstDb.PlotStyleNameDictionaryId);
                    }
                }

                // These tables are opened once and reused to map linetype and text style names in
                // all three style sections below.
                var dstLinetypeTbl = dstTrans.GetObject(dstDb.LinetypeTableId, OpenMode.ForRead) as LinetypeTable;
                var dstTextStyleTbl = dstTrans.GetObject(dstDb.TextStyleTableId, OpenMode.ForRead) as TextStyleTable;

                // MLStyleDictionary
                if (srcDb.MLStyleDictionaryId.IsNull == false)
                {
                    if (dstDb.MLStyleDictionaryId.IsNull == false)
                    {
                        DBDictionary  sourceMLStyleDict =  srcTrans.GetObject (srcDb.MLStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                        DBDictionary  targetMLStyleDict =  dstTrans.GetObject (dstDb.MLStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                        if ((sourceMLStyleDict != null) && (targetMLStyleDict != null))
                        {
                            // Only styles already present in the destination are updated, and only
                            // when the source has an entry with the same key. Source-only styles
                            // are not added here.
                            foreach (DBDictionaryEntry entry in targetMLStyleDict)
                            {
                                if (sourceMLStyleDict.Contains(entry.Key))
                                {
                                    MlineStyle  sourceMlineStyle = srcTrans.GetObject(sourceMLStyleDict.GetAt(entry.Key), OpenMode.ForRead)
                                        as MlineStyle;
                                    MlineStyle  targetMlineStyle = dstTrans.GetObject(entry.Value, OpenMode.ForWrite)
                                        as MlineStyle;

                                    if ((sourceMlineStyle != null) && (targetMlineStyle != null))
                                    {
                                        // Reset is called before any property is copied, so the
                                        // values set below are applied on top of the reset style.
                                        targetMlineStyle.Reset ();

                                        targetMlineStyle.Name = sourceMlineStyle.Name;
                                        targetMlineStyle.Description = sourceMlineStyle.Description;

                                        targetMlineStyle.ShowMiters = sourceMlineStyle.ShowMiters;
                                        targetMlineStyle.StartSquareCap = sourceMlineStyle.StartSquareCap;
                                        targetMlineStyle.StartRoundCap = sourceMlineStyle.StartRoundCap;
                                        targetMlineStyle.StartInnerArcs = sourceMlineStyle.StartInnerArcs;
                                        targetMlineStyle.EndSquareCap = sourceMlineStyle.EndSquareCap;
                                        targetMlineStyle.EndRoundCap = sourceMlineStyle.EndRoundCap;
                                        targetMlineStyle.EndInnerArcs = sourceMlineStyle.EndInnerArcs;
                                        targetMlineStyle.FillColor = sourceMlineStyle.FillColor;
                                        targetMlineStyle.Filled = sourceMlineStyle.Filled;
                                        targetMlineStyle.StartAngle = sourceMlineStyle.StartAngle;
                                        targetMlineStyle.EndAngle = sourceMlineStyle.EndAngle;

                                        MlineStyleElementCollection sourceElements = sourceMlineStyle.Elements;
                                        MlineStyleElementCollection targetElements = targetMlineStyle.Elements;

                                        // Each source element is added with its offset and colour.
                                        // Its linetype is mapped by name into the destination; if
                                        // the source record cannot be read, Continuous is used
                                        // instead. For example, an element using "HIDDEN" gets the
                                        // destination's "HIDDEN" id.
                                        for (int i = 0; i <  sourceElements.Count; i++)
                                        {
                                            MlineStyleElement  sourceElement = sourceElements[i];
                                            LinetypeTableRecord ltTableRec = srcTrans.GetObject(sourceElement.LinetypeId, OpenMode.ForRead) 
                                                as LinetypeTableRecord;
                                            // The name lookup relies on the linetype having been
                                            // cloned by CopyOtherTableItems earlier in
                                            // InitialNewDB.
                                            ObjectId ltId = (ltTableRec != null) ? dstLinetypeTbl[ltTableRec.Name] : ObjectId.Null;
                                            if (ltId.IsNull)
                                                ltId = dstDb.ContinuousLinetype;

                                            targetElements.Add(
                                                    new MlineStyleElement(sourceElement.Offset,
                                                        sourceElement.Color,  ltId), false);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }

                // MLeaderStyleDictionary
                if (srcDb.MLeaderStyleDictionaryId.IsNull == false)
                {
                    if (dstDb.MLeaderStyleDictionaryId.IsNull == false)
                    {
                        DBDictionary  sourceMLeaderStyleDict =  srcTrans.GetObject (srcDb.MLeaderStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                        DBDictionary  targetMLeaderStyleDict =  dstTrans.GetObject (dstDb.MLeaderStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                        if ((sourceMLeaderStyleDict != null) && (targetMLeaderStyleDict != null))
                        {
                            // As with multiline styles, only destination entries whose key also
                            // exists in the source are overwritten, one property at a time.
                            foreach (DBDictionaryEntry entry in targetMLeaderStyleDict)
                            {
                                if (sourceMLeaderStyleDict.Contains(entry.Key))
                                {
                                    MLeaderStyle  sourceMLeaderStyle = srcTrans.GetObject(sourceMLeaderStyleDict.GetAt(entry.Key), OpenMode.ForRead)
                                        as MLeaderStyle;
                                    MLeaderStyle  targetMLeaderStyle = dstTrans.GetObject(entry.Value, OpenMode.ForWrite)
                                        as MLeaderStyle;

                                    if ((sourceMLeaderStyle != null) && (targetMLeaderStyle != null))
                                    {
                                        // CopyFrom has a problem in older ACAD, so the properties are copied one by one
                                        targetMLeaderStyle.Annotative = sourceMLeaderStyle.Annotative;

                                        // Content type, draw order, segment limits and angle
                                        // constraints are copied directly.
                                        targetMLeaderStyle.ContentType = sourceMLeaderStyle.ContentType;
                                        targetMLeaderStyle.DrawMLeaderOrderType = sourceMLeaderStyle.DrawMLeaderOrderType;
                                        targetMLeaderStyle.DrawLeaderOrderType = sourceMLeaderStyle.DrawLeaderOrderType;
                                        targetMLeaderStyle.MaxLeaderSegmentsPoints = sourceMLeaderStyle.MaxLeaderSegmentsPoints;
                                        targetMLeaderStyle.FirstSegmentAngleConstraint = sourceMLeaderStyle.FirstSegmentAngleConstraint;
                                        targetMLeaderStyle.SecondSegmentAngleConstraint = sourceMLeaderStyle.SecondSegmentAngleConstraint;
                                        targetMLeaderStyle.LeaderLineType = sourceMLeaderStyle.LeaderLineType;
                                        targetMLeaderStyle.LeaderLineColor = sourceMLeaderStyle.LeaderLineColor;
                                        // The leader linetype is mapped by name. An unreadable
                                        // source record or a null match falls back to the
                                        // destination's Continuous linetype.
                                        LinetypeTableRecord llTableRec = srcTrans.GetObject(sourceMLeaderStyle.LeaderLineTypeId, OpenMode.ForRead) 
                                            as LinetypeTableRecord;
                                        ObjectId llTarget = (llTableRec != null) ? dstLinetypeTbl[llTableRec.Name] : ObjectId.Null;
                                        targetMLeaderStyle.LeaderLineTypeId = (llTarget.IsNull) ? dstDb.ContinuousLinetype : llTarget;
                                        // Lineweight, landing, dogleg and arrow size are copied
                                        // directly.
                                        targetMLeaderStyle.LeaderLineWeight = sourceMLeaderStyle.LeaderLineWeight;
                                        targetMLeaderStyle.EnableLanding = sourceMLeaderStyle.EnableLanding;
                                        targetMLeaderStyle.LandingGap = sourceMLeaderStyle.LandingGap;
                                        targetMLeaderStyle.EnableDogleg = sourceMLeaderStyle.EnableDogleg;
                                        targetMLeaderStyle.DoglegLength = sourceMLeaderStyle.DoglegLength;
                                        targetMLeaderStyle.ArrowSize = sourceMLeaderStyle.ArrowSize;
                                        // DefaultMText is copied only when it exists and has
                                        // nonempty Contents; otherwise the destination's default
                                        // text is kept.
                                        if ((null != sourceMLeaderStyle.DefaultMText) &&
                                            (sourceMLeaderStyle.DefaultMText.Contents != null) &&
                                            (sourceMLeaderStyle.DefaultMText.Contents.Length > 0))
                                        {
                                            targetMLeaderStyle.DefaultMText = sourceMLeaderStyle.DefaultMText;
                                        }
                                        // The text style is mapped by name. When the name is
                                        // absent, the destination style keeps its own text style,
                                        // and a null lookup result falls back to dstDb.Textstyle.
                                        TextStyleTableRecord ttTableRec = srcTrans.GetObject(sourceMLeaderStyle.TextStyleId, OpenMode.ForRead) 
                                            as TextStyleTableRecord;
                                        if ((ttTableRec != null) && dstTextStyleTbl.Has(ttTableRec.Name))
                                        {
                                            ObjectId ttTarget = dstTextStyleTbl[ttTableRec.Name];
                                            targetMLeaderStyle.TextStyleId = ttTarget.IsNull ? dstDb.Textstyle : ttTarget;
                                        }
                                        // Text attachment is stored per leader direction, so the
                                        // left and right settings are copied with separate calls.
                                        targetMLeaderStyle.SetTextAttachmentType(
                                            sourceMLeaderStyle.GetTextAttachmentType(LeaderDirectionType.LeftLeader), 
                                            LeaderDirectionType.LeftLeader);
                                        targetMLeaderStyle.SetTextAttachmentType(
                                            sourceMLeaderStyle.GetTextAttachmentType(LeaderDirectionType.RightLeader), 
                                            LeaderDirectionType.RightLeader);
                                        // Text angle, alignment, colour, height, frame and block
                                        // settings follow as direct copies, then scale and break
                                        // size.
                                        targetMLeaderStyle.TextAngleType = sourceMLeaderStyle.TextAngleType;
                                        targetMLeaderStyle.TextAlignmentType = sourceMLeaderStyle.TextAlignmentType;
                                        targetMLeaderStyle.TextAlignAlwaysLeft = sourceMLeaderStyle.TextAlignAlwaysLeft;
                                        targetMLeaderStyle.TextColor = sourceMLeaderStyle.TextColor;
                                        targetMLeaderStyle.TextHeight = sourceMLeaderStyle.TextHeight;
                                        targetMLeaderStyle.EnableFrameText = sourceMLeaderStyle.EnableFrameText;
                                        targetMLeaderStyle.BlockColor = sourceMLeaderStyle.BlockColor;
                                        targetMLeaderStyle.BlockScale = sourceMLeaderStyle.BlockScale;
                                        targetMLeaderStyle.EnableBlockScale = sourceMLeaderStyle.EnableBlockScale;
                                        targetMLeaderStyle.BlockRotation = sourceMLeaderStyle.BlockRotation;
                                        targetMLeaderStyle.EnableBlockRotation = sourceMLeaderStyle.EnableBlockRotation;
                                        targetMLeaderStyle.BlockConnectionType = sourceMLeaderStyle.BlockConnectionType;
                                        targetMLeaderStyle.Scale = sourceMLeaderStyle.Scale;
                                        targetMLeaderStyle.BreakSize = sourceMLeaderStyle.BreakSize;

                                        // The arrow and content blocks are cloned into the
                                        // destination block table only when the source style uses
                                        // at least one of them.
                                        if ((sourceMLeaderStyle.ArrowSymbolId.IsNull == false)
                                            || (sourceMLeaderStyle.BlockId.IsNull == false))
                                        {
                                            using (IdMapping idMap = new IdMapping())
                                            {
                                                ObjectIdCollection ids = new ObjectIdCollection();
                                                if (sourceMLeaderStyle.ArrowSymbolId.IsNull == false)
                                                    ids.Add(sourceMLeaderStyle.ArrowSymbolId);
                                                if (sourceMLeaderStyle.BlockId.IsNull == false)
                                                    ids.Add(sourceMLeaderStyle.BlockId);

                                                // Ignore keeps any same-named block already in
                                                // dstDb, and the map then points to that existing
                                                // block.
                                                dstDb.WblockCloneObjects(ids, dstDb.BlockTableId, idMap, 
                                                    DuplicateRecordCloning.Ignore, false);

                                                if ((sourceMLeaderStyle.ArrowSymbolId.IsNull == false) 
                                                    &&  (idMap.Contains(sourceMLeaderStyle.ArrowSymbolId)))
                                                {
                                                    // The style is re-pointed only when the map holds
                                                    // the source id; otherwise it keeps its current
                                                    // arrow symbol.
                                                    targetMLeaderStyle.ArrowSymbolId = idMap.Lookup(sourceMLeaderStyle.ArrowSymbolId).Value;
                                                }
                                                if ((sourceMLeaderStyle.BlockId.IsNull == false) 
                                                    && (idMap.Contains(sourceMLeaderStyle.BlockId)))
                                                {
                                                    // The content block follows the same rule as the
                                                    // arrow symbol.
                                                    targetMLeaderStyle.BlockId = idMap.Lookup(sourceMLeaderStyle.BlockId).Value;
                                                }
                                            }
                                        }
                                    }                                    
                                }
                            }
                        }
                    }
                }

                // TableStyle Dictionary
                if (srcDb.TableStyleDictionaryId.IsNull == false)
                {
                    if (dstDb.TableStyleDictionaryId.IsNull == false)
                    {
                        DBDictionary  sourceTableStyleDict =  srcTrans.GetObject (srcDb.TableStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                        DBDictionary  targetTableStyleDict =  dstTrans.GetObject (dstDb.TableStyleDictionaryId, OpenMode.ForRead) as DBDictionary;
                        if ((sourceTableStyleDict != null) && (targetTableStyleDict != null))
                        {
                            // Table styles follow the same rule: existing destination entries with
                            // a matching source key are overwritten, and nothing new is created.
                            foreach (DBDictionaryEntry entry in targetTableStyleDict)
                            {
                                if (sourceTableStyleDict.Contains(entry.Key))
                                {
                                    TableStyle  srcTableStyle = srcTrans.GetObject(sourceTableStyleDict.GetAt(entry.Key), OpenMode.ForRead)
                                        as TableStyle;
                                    TableStyle  targetTableStyle = dstTrans.GetObject(entry.Value, OpenMode.ForWrite)
                                        as TableStyle;

                                    if ((srcTableStyle != null) && (targetTableStyle != null))
                                    {
                                        targetTableStyle.Description = srcTableStyle.Description;

                                        targetTableStyle.BitFlags = srcTableStyle.BitFlags;
                                        targetTableStyle.FlowDirection = srcTableStyle.FlowDirection;
                                        targetTableStyle.HorizontalCellMargin = srcTableStyle.HorizontalCellMargin;
                                        targetTableStyle.VerticalCellMargin = srcTableStyle.VerticalCellMargin;
                                        targetTableStyle.IsTitleSuppressed = srcTableStyle.IsTitleSuppressed;
                                        targetTableStyle.IsHeaderSuppressed = srcTableStyle.IsHeaderSuppressed;

                                        // Cell styles are copied by the helper before the per-row
                                        // settings below are applied.
                                        TableStyleHelper.CopyCellStyles(targetTableStyle, srcTableStyle);

                                        // Each style is copied across three row types and, for
                                        // each row type, six grid line types, giving 18 grid
                                        // combinations per style.
                                        var rowTypes = new  RowType[]{RowType.DataRow , RowType.HeaderRow, RowType.TitleRow};						    
                                        var gridLineTypes = new GridLineType[] {GridLineType.HorizontalTop, GridLineType.HorizontalInside, 
                                         GridLineType.HorizontalBottom, GridLineType.VerticalLeft, GridLineType.VerticalInside, GridLineType.VerticalRight };

                                        foreach(var rowType in rowTypes) // iterate through row types
                                        {
                                            // The row's text style is mapped by name. A missing
                                            // name, or a null result, leaves that row's
                                            // destination text style unchanged.
                                            TextStyleTableRecord srcTextStyle = srcTrans.GetObject(srcTableStyle.TextStyle(rowType), OpenMode.ForRead)
                                                as TextStyleTableRecord;
                                            if ((srcTextStyle != null) && dstTextStyleTbl.Has(srcTextStyle.Name))
                                            {
                                                ObjectId textStyle = dstTextStyleTbl[srcTextStyle.Name];
                                                if (textStyle.IsNull == false)
                                                {
                                                    targetTableStyle.SetTextStyle(textStyle, (int)rowType);
                                                }
                                            }

                                            // Height, alignment, text colour and background colour
                                            // are copied per row, with the row type cast to int
                                            // for these setters.
                                            targetTableStyle.SetTextHeight(srcTableStyle.TextHeight(rowType), (int)rowType);
                                            targetTableStyle.SetAlignment(srcTableStyle.Alignment(rowType), (int)rowType);
                                            targetTableStyle.SetColor(srcTableStyle.Color(rowType),(int)rowType);
                                            targetTableStyle.SetBackgroundColor(srcTableStyle.BackgroundColor(rowType), (int)rowType);

                                            foreach(var gridLineType in gridLineTypes) // iterate through grid types, all 6 of them
                                            {
                                                // Weight, colour and visibility are copied for each
                                                // grid line of the row.
                                                targetTableStyle.SetGridLineWeight(srcTableStyle.GridLineWeight(gridLineType, rowType),
                                                    (int)gridLineType, (int)rowType);
                                                targetTableStyle.SetGridColor(srcTableStyle.GridColor(gridLineType, rowType),
                                                    (int)gridLineType, (int)rowType);
                                                targetTableStyle.SetGridVisibility(srcTableStyle.GridVisibility(gridLineType, rowType),
                                                    (int)gridLineType, (int)rowType);
                                            }

                                            // Data type, unit type and format are copied per row;
                                            // these setters take the row type without a cast.
                                            targetTableStyle.SetDataType(srcTableStyle.DataType (rowType),
                                                srcTableStyle.UnitType (rowType), rowType);
                                            targetTableStyle.SetFormat(srcTableStyle.Format (rowType), rowType);
                                        }
                                    }                                 
                                }
                            }
                        }
                    }
                }

                // Destination changes commit first; the source transaction holds only reads.
                dstTrans.Commit();
                srcTrans.Commit();
            }
        }

        /// <summary>
        /// Clones every entry object of one source dictionary into the destination dictionary,
        /// using the database that owns dstDictionaryId. DuplicateRecordCloning.Ignore keeps
        /// entries whose names already exist in the destination. An empty source dictionary yields
        /// an empty clone list.
        /// </summary>
        private void CloneSingleDictionary(Transaction srcTrans, ObjectId srcDictionaryId, ObjectId dstDictionaryId)
        {
            DBDictionary  sourceDict =  srcTrans.GetObject(srcDictionaryId, OpenMode.ForRead) as DBDictionary;
            if (sourceDict != null)
            {
                using (ObjectIdCollection ids = new ObjectIdCollection())
                {
                    foreach (DBDictionaryEntry entry in sourceDict)
                    {
                        ids.Add(entry.Value);
                    }

                    using (IdMapping map = new IdMapping())
                    {
                        dstDictionaryId.Database.WblockCloneObjects(ids, dstDictionaryId, map, DuplicateRecordCloning.Ignore, false);
                    }
                }
            }
        }

#region Properties
        /// <summary>
        /// Exposes the stored current-layer name. The setter lets a caller choose a different layer
        /// name after InitialNewDB and before FinalizeNewDb, since SetCurrentLayer reads this
        /// property.
        /// </summary>
        public string CLayerName
        {
            get { return _clayerName; }
            set { _clayerName = value; }
        }
#endregion
    }
}

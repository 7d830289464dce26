using System;

using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    ///  Database utility class to help in converting source database
    ///  to a new database to do export layout.
    /// </summary>
    /// 
    sealed class DatabaseUtilities
    {
        ///<summary>
        /// Binds the Xrefs in a host drawing
        ///</summary>
        ///
        ///<param name="db">Database containing the host Xrefs to bind</param>
        ///
        ///<returns> Enum value signifying if binding operation failed</returns>

        internal static BindXrefStatus BindXrefs(Database db)
        {
            // Only host-level xref nodes are examined; a node is bound only when both the graph
            // node and its block table record report Resolved.
            XrefGraph xrefGraph = db.GetHostDwgXrefGraph(false);
            using (ObjectIdCollection xrefsToBind = new ObjectIdCollection())
            {
                using (Transaction trans = db.TransactionManager.StartTransaction())
                {
                    for (int i = 0; i < xrefGraph.NumNodes; i++)
                    {
                        XrefGraphNode xrefNode = xrefGraph.GetXrefNode(i);
                        if (xrefNode.XrefStatus != XrefStatus.Resolved)
                          continue;

                        ObjectId xrefBTRId = xrefNode.BlockTableRecordId;
                        if (xrefBTRId.IsNull || xrefBTRId.IsErased)
                            continue;

                        BlockTableRecord xrefBTR = trans.GetObject(
                            xrefBTRId, OpenMode.ForRead, false) as BlockTableRecord;
                        if (xrefBTR != null && xrefBTR.XrefStatus == XrefStatus.Resolved)
                            xrefsToBind.Add(xrefBTRId);
                    }
                    // The transaction is committed before binding so that no record is still open
                    // when BindXrefs modifies the table.
                    trans.Commit();
                }
                try
                {
                    // An empty collection skips the call, so a drawing without resolved xrefs
                    // always returns OK.
                    if (xrefsToBind.Count > 0)
                        db.BindXrefs(xrefsToBind, false);
                }
                catch (Autodesk.AutoCAD.Runtime.Exception ex)
                {
                    // Only these two error codes are mapped to status values; any other failure is
                    // rethrown to the caller.
                    if (ex.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.XRefId)
                        return BindXrefStatus.BindVetoed;
                    else if (ex.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.XRefNotAllowed)
                        return BindXrefStatus.BindNotAllowed;
                    else
                        throw ex;
                }
            }
            return BindXrefStatus.OK;
        }


        ///<summary>
        /// Tests to see whether the given DBObject is a true block reference
        ///</summary>
        ///
        ///<param name="obj"> DBObject to test for true block reference</param>
        ///
        ///<returns> True if the object is true block reference</returns>

        internal static bool IsTrueBlockReference(DBObject obj)
        {
            // Custom objects and tables derive from BlockReference but are excluded, so only plain
            // block inserts count as true block references.
            if (obj == null)
                return false;
            else if (DBObject.IsCustomObject(obj.Id))
                return false;
            else
                return (obj is BlockReference) && !(obj is Table);
        }


        ///<summary>
        /// Retrieves Custom TextStyleTabelRecord if the same exists in the database
        ///</summary>
        ///
        ///<param name="textStyle"> Type of source textstyle</param>
        ///<param name="db"> Database to search for corresponding text style </param>
        ///
        ///<returns> TextStyleTableRecord if found or null</returns>

        internal static TextStyleTableRecord FindCorrespondingTextStyleTableRecord(TextStyle textStyle, Database db)
        {
            TextStyleTableRecord textDrawStyle = null;
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                TextStyleTable styleTable = trans.GetObject(db.TextStyleTableId, OpenMode.ForRead) as TextStyleTable;
                if (DebugUtil.Verify(styleTable != null))
                {
                    // The first record that matches wins; later duplicates with the same font data
                    // are never returned.
                    foreach (ObjectId id in styleTable)
                    {
                        TextStyleTableRecord record = trans.GetObject(id, OpenMode.ForRead) as TextStyleTableRecord;
                        if (DebugUtil.Verify(record != null) && IsTextStyleSame(textStyle, record))
                        {
                            textDrawStyle = record;
                            break;
                        }
                    }
                }
                trans.Commit();
            }
            return textDrawStyle;
        }


        private static bool IsTextStyleSame(TextStyle textStyle, TextStyleTableRecord textStyleRecord)
        {
            // Height, width factor and obliquing angle are not compared, so records that differ
            // only in those still count as the same style.
            if (textStyle.BigFontFileName == textStyleRecord.BigFontFileName &&
                textStyle.FileName == textStyleRecord.FileName &&
                textStyle.Font == textStyleRecord.Font &&
                textStyle.Vertical == textStyleRecord.IsVertical)
                return true;
            else
                return false;
        }


        ///<summary>
        /// Adds new custom TextStyleTableRecord in the database
        ///</summary>
        /// 
        ///<param name="textStyle"> Type of source textstyle </param>
        ///<param name="db"> Database in which TextStyleTableRecord is added </param>
        ///
        ///<returns> newly added TextStyleTableRecord </returns>

        internal static TextStyleTableRecord CreateTextStyleTableRecord
            (TextStyle textStyle, Database db)
        {
            TextStyleTableRecord resultRecord = null;
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                TextStyleTable styleTable = trans.GetObject(
                    db.TextStyleTableId, OpenMode.ForWrite)
                        as TextStyleTable;
                if (styleTable != null)
                {
                    resultRecord = new TextStyleTableRecord();

                    // The name is always suffixed with a counter, for example CustomTextStyle0,
                    // then CustomTextStyle1 if that is taken.
                    resultRecord.Name = CreateUniqueNameForSymbolTableRecord(
                        "CustomTextStyle", styleTable);

                    // The record is added to the table before its font properties are set.
                    styleTable.Add(resultRecord);

                    resultRecord.BigFontFileName = textStyle.BigFontFileName;
                    resultRecord.FileName = textStyle.FileName;

                    try
                    {
                        // Assigning an SHX font raises FontExpected, which is ignored so the
                        // record keeps its file names without a typeface.
                        resultRecord.Font = textStyle.Font;
                    }
                    catch (Autodesk.AutoCAD.Runtime.Exception exc)
                    {
                        // for an SHX font, we need to ignore this Exception type
                        // Otherwise, we need to propogate this Exception farther
                        if (exc.ErrorStatus != Autodesk.AutoCAD.Runtime.ErrorStatus.FontExpected)
                        {
                            throw exc;
                        }
                    }

                    resultRecord.IsVertical = textStyle.Vertical;
                    resultRecord.ObliquingAngle = textStyle.ObliquingAngle;
                    resultRecord.TextSize = textStyle.TextSize;
                    resultRecord.XScale = textStyle.XScale;

                    trans.AddNewlyCreatedDBObject(resultRecord, true);
                }
                // Commits even when the table cannot be opened, in which case the method returns
                // null.
                trans.Commit();
            }
            return resultRecord;
        }


        ///<summary>
        /// Appends a number to the default name as many times until a 
        /// unique name for the table record is found
        ///</summary>
        ///
        ///<param name="defaultName"> default name </param>
        ///<param name="symbolTable"> SymbolTable to check for new name </param>
        /// 
        ///<returns> Returns a valid Unique Name in the symbol table</returns>

        internal static string CreateUniqueNameForSymbolTableRecord(
            string defaultName, SymbolTable symbolTable)
        {
            // The base is cut to 30 characters before the counter is appended, so the result is
            // the 30 characters plus digits.
            if (defaultName.Length > 30)
                defaultName = defaultName.Substring(0, 30);

            int counter = 0;
            string resultName = defaultName + counter.ToString();
            // The first two tries both use suffix 0, so the names checked are base0, base0, base1
            // and so on, until one is free.
            while (symbolTable.Has(resultName))
            {
                resultName = defaultName + counter.ToString();
                counter++;
            }
            return resultName;
        }
    }
}

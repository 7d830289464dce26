/*
 * Supplies table-specific properties for both view records and viewport records, choosing the
 * branch by the type rec casts to. Views get whatever the index-extract protocol extension yields
 * plus a category entry. Viewports get their visual style's description. An exception in either
 * branch returns an empty array and discards anything gathered so far, and any other record type
 * also yields an empty array.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;
using Connect.Extraction.Extractors.AutoCADExtractor;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    internal class ViewTableRecordReader : SymbolTableRecordReader
    {
        protected override Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] GetCustomProperties(SymbolTableRecord rec, string propertyId, Transaction transaction)
        {
            ViewTableRecord viewRec = rec as ViewTableRecord;
            if (viewRec != null)
            {
                System.Collections.Generic.List<Autodesk.AutoCAD.DwgIndx.IndexObjectProperty> props = new System.Collections.Generic.List<Autodesk.AutoCAD.DwgIndx.IndexObjectProperty>();
                try
                {
                    // GetExtractPE may return null, in which case only the category entry is
                    // produced.
                    Autodesk.AutoCAD.DwgIndx.IndexExtractPE pe = Autodesk.AutoCAD.DwgIndx.IndexExtractPE.GetExtractPE(viewRec);
                    if (pe != null)
                    {
                        // These entries are keyed by the view's handle text rather than the
                        // propertyId passed in.
                        props.AddRange(pe.ExtractIndexData(viewRec, viewRec.Handle.ToString()));
                    }
                    // A view with a non-empty thumbnail gets the category added here; the add
                    // after the try block is then skipped, so it has one category entry.
                    if (viewRec.Thumbnail != null)
                    {
                        if (!viewRec.Thumbnail.Size.IsEmpty)
                        {
                            props.Add(new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Category, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, viewRec.CategoryName));
                        }
                    }
                }
                catch
                {
                    // An exception here drops even the extension data already collected for this
                    // view.
                    return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] { };
                }
                // Covers views with no thumbnail or an empty one, which the try block did not tag.
                if (viewRec.Thumbnail == null || viewRec.Thumbnail.Size.IsEmpty)
                {
                    props.Add(new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Category, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, viewRec.CategoryName));
                }
                return props.ToArray();
            }

            ViewportTableRecord viewportRec = rec as ViewportTableRecord;
            if (viewportRec != null)
            {
                try
                {
                    // Opened in the caller's transaction; if the object is not a visual style the
                    // cast gives null and the method falls through to an empty array.
                    DBVisualStyle visStyle = transaction.GetObject(viewportRec.VisualStyleId, OpenMode.ForRead) as DBVisualStyle;
                    if (visStyle != null)
                    {
                        return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[]
                        {
                            new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Autodesk.AutoCAD.DwgIndx.PropertyDefConstants.DEEPINDEX_VISUALSTYLE_PROPNAME, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, visStyle.Description)
                        };
                    }
                }
                catch
                {
                    return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] { };
                }
            }
            return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] { };
        }
    }
}

/*
 * Adds a linetype record's comments and ASCII description as two location properties, which the
 * shared reader appends after its common per-record properties.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    internal class LinetypeTableRecordReader : SymbolTableRecordReader
    {
        protected override Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] GetCustomProperties(SymbolTableRecord rec, string propertyId, Transaction transaction)
        {
            // Assumes rec is a LinetypeTableRecord; the cast result is used without a null check.
            LinetypeTableRecord lineTypeRec = rec as LinetypeTableRecord;
            return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[]
            {
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Comments, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, lineTypeRec.Comments),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_AsciiDescription, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, lineTypeRec.AsciiDescription)
            };
        }
    }
}

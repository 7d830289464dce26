/*
 * Gives dimension-style records a reader whose custom properties are empty, so only the shared
 * reader's common per-record properties are emitted.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    internal class DimStyleTableRecordReader : SymbolTableRecordReader
    {
        protected override Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] GetCustomProperties(SymbolTableRecord rec, string propertyId, Transaction transaction)
        {
            return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] { };
        }
    }
}

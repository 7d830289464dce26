/*
 * Adds a text style's name, big-font file name and font file name as location properties on top of
 * the shared reader's common per-record properties.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    internal class TextStyleTableRecordReader : SymbolTableRecordReader
    {
        protected override Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] GetCustomProperties(SymbolTableRecord rec, string propertyId, Transaction transaction)
        {
            // Assumes rec is a TextStyleTableRecord; the cast result is used without a null check.
            TextStyleTableRecord textRec = rec as TextStyleTableRecord;
            return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[]
            {
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, Extraction.Extractors.AutoCADExtractor.Extractor.NAME_MONIKER, Autodesk.AutoCAD.DwgIndx.PropertyDefConstants.DEEPINDEX_NAME_PROPNAME, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, textRec.Name),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_BigFontFileName, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, textRec.BigFontFileName),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Autodesk.AutoCAD.DwgIndx.PropertyDefConstants.DEEPINDEX_FILENAME_PROPNAME, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, textRec.FileName)
            };
        }
    }
}

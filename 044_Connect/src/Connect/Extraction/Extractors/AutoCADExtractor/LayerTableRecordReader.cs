/*
 * Supplies the layer-specific properties that the shared symbol table reader appends after each
 * record's handle, subclass, name and usage entries. It opens the layer's linetype record through
 * the caller's transaction to report the linetype name. Color, plot style, description and
 * lineweight are passed through as location properties, and the layer's used flag becomes a usage
 * property.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    internal class LayerTableRecordReader : SymbolTableRecordReader
    {
        protected override Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[] GetCustomProperties(SymbolTableRecord rec, string propertyId, Transaction transaction)
        {
            // Precondition: rec must be a LayerTableRecord, since the cast result is used below
            // without a null check.
            LayerTableRecord layerRec = rec as LayerTableRecord;
            // Opens the linetype the layer references in the same transaction so its name, not its
            // object id, can be reported.
            LinetypeTableRecord lineTypeRec = transaction.GetObject(layerRec.LinetypeObjectId, OpenMode.ForRead) as LinetypeTableRecord;

            return new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty[]
            {
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Color, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, Util.GetColorName(layerRec.Color)),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_PlotStyleName,  Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, layerRec.PlotStyleName),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Description, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, layerRec.Description),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_LinetypeName, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, lineTypeRec.Name),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_Lineweight, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.LOCATION, layerRec.LineWeight.ToString()),
                new Autodesk.AutoCAD.DwgIndx.IndexObjectProperty(propertyId, null, Resources.PropertyDisplayName_LayerUsage, Autodesk.AutoCAD.DwgIndx.IndexObjectPropertyType.USAGE, layerRec.IsUsed)
            };
        }
    }
}

/*
 * Defines the callback signature that builds one usage property from an object id and property id.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DwgIndx;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    public delegate Autodesk.AutoCAD.DwgIndx.IndexObjectProperty GetUsagePropertyDelegate(Autodesk.AutoCAD.DatabaseServices.ObjectId oId, string propertyId);
}

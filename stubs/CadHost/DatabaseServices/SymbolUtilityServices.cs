// Stand-in for the CAD system: helpers about symbol tables.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public static class SymbolUtilityServices
    {
        public static ObjectId GetBlockModelSpaceId(Database database)
        {
            return ((BlockTable)database.GetObject(database.BlockTableId))[BlockTableRecord.ModelSpace];
        }
    }
}

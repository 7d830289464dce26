// Stand-in for the CAD system: the names and ids that every drawing has.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public static class SymbolUtilityServices
    {
        public const string LayerZeroName = "0";

        public const string LayerDefpointsName = "Defpoints";

        public const string ViewportActiveName = "*Active";

        public static ObjectId GetBlockModelSpaceId(Database db) => db.Record(db.BlockTableId, BlockTableRecord.ModelSpace);

        public static ObjectId GetBlockPaperSpaceId(Database db) => db.Record(db.BlockTableId, BlockTableRecord.PaperSpace);

        public static ObjectId GetLayerZeroId(Database db) => db.LayerZero;
    }
}

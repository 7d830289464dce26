// Stand-in for the CAD system: an extraction table of the older kind, which holds its template itself:
// a table with xdata of the application ACDXLEGACY, one string (code 1000) a template record.
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxTableWrapper
    {
        private const string Application = "ACDXLEGACY";

        private DxTableWrapper(ObjectId table)
        {
            Table = table;
        }

        public ObjectId Table { get; }

        /// <summary>The template's records.</summary>
        public object Template => Records(Table);

        public static bool IsDxTable(ObjectId id)
        {
            return !id.IsNull && id.Database.GetObject(id) is DatabaseServices.Table && Records(id).Length > 0;
        }

        public static DxTableWrapper Create(ObjectId id)
        {
            return IsDxTable(id) ? new DxTableWrapper(id) : null;
        }

        /// <summary>Takes the template out of the table, which is then an ordinary table.</summary>
        public void ClearData()
        {
            DBObject table = Table.Database.GetObject(Table);
            table.XData = new ResultBuffer(new TypedValue((int)DxfCode.ExtendedDataRegAppName, Application));
        }

        private static string[] Records(ObjectId id)
        {
            ResultBuffer xdata = id.Database.GetObject(id).GetXDataForApplication(Application);
            return xdata == null ? new string[0] : xdata.AsArray().Skip(1).Select(v => (string)v.Value).ToArray();
        }
    }
}

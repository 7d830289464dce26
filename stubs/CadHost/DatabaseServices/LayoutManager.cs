// Stand-in for the CAD system: the layouts of the working drawing; the current one is CTAB.

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class LayoutManager
    {
        public static LayoutManager Current { get; } = new LayoutManager();

        /// <summary>The layouts are those of the working drawing.</summary>
    private static Database Db => HostApplicationServices.WorkingDatabase;

        public string CurrentLayout
        {
            get => (string)Db.GetSystemVariable("CTAB");
            set => Db.SetSystemVariable("CTAB", value);
        }

        /// <summary>The layout of that name; the null id when there is none.</summary>
        public ObjectId GetLayoutId(string name)
        {
            var layouts = (DBDictionary)Db.GetObject(Db.LayoutDictionaryId);
            return layouts.Contains(name) ? layouts.GetAt(name) : ObjectId.Null;
        }
    }
}

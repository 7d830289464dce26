// Stand-in for the CAD system: the layouts of the working drawing and which one is current (CTAB): the model
// tab ("Model", TILEMODE 1) or a paper layout (TILEMODE 0).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayoutManager
    {
        public static LayoutManager Current { get; } = new LayoutManager();

        /// <summary>The layouts are those of the working drawing.</summary>
        private static Database Db => HostApplicationServices.WorkingDatabase;

        public string CurrentLayout
        {
            get { return (string)Db.GetSystemVariable("CTAB"); }
            set
            {
                ObjectId id = GetLayoutId(value);
                if (id.IsNull)
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
                Layout layout = (Layout)Db.GetObject(id);
                Db.SetSystemVariable("CTAB", layout.LayoutName);
                Db.SetSystemVariable("TILEMODE", layout.ModelType ? 1 : 0);
            }
        }

        /// <summary>The layout of that name; the null id when there is none.</summary>
        public ObjectId GetLayoutId(string name)
        {
            var layouts = (DBDictionary)Db.GetObject(Db.LayoutDictionaryId);
            return layouts.Contains(name) ? layouts.GetAt(name) : ObjectId.Null;
        }
    }
}

// Stand-in for the CAD system: the layouts of the active drawing and which one is current: the model
// tab ("Model", TILEMODE 1) or the paper layout (TILEMODE 0).
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayoutManager
    {
        public static LayoutManager Current { get; } = new LayoutManager();

        private static Database Db => HostApplicationServices.WorkingDatabase;

        public string CurrentLayout
        {
            get { return (string)Db.GetSystemVariable("CTAB"); }
            set
            {
                Layout layout = (Layout)Db.GetObject(GetLayoutId(value));
                Db.SetSystemVariable("CTAB", layout.LayoutName);
                Db.SetSystemVariable("TILEMODE", layout.LayoutName == "Model" ? 1 : 0);
            }
        }

        /// <summary>The layout of the name; an unknown name throws.</summary>
        public ObjectId GetLayoutId(string name)
        {
            foreach (Layout l in Db.Layouts)
                if (string.Equals(l.LayoutName, name, StringComparison.OrdinalIgnoreCase))
                    return l.ObjectId;
            throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
        }
    }
}

// Stand-in for the CAD system: a layout (the model tab or a paper layout) and the block that holds its entities.
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class Layout : DBObject
    {
        public string LayoutName { get; internal set; }

        public ObjectId BlockTableRecordId { get; internal set; }

        /// <summary>The viewports of the layout's paper space (number 1, the paper space view, first).</summary>
        public ObjectIdCollection GetViewports()
        {
            var ids = new ObjectIdCollection();
            foreach (Viewport v in ((BlockTableRecord)Database.GetObject(BlockTableRecordId)).Select(Database.GetObject).OfType<Viewport>().Where(v => !v.IsErased).OrderBy(v => v.Number))
                ids.Add(v.ObjectId);
            return ids;
        }
    }
}

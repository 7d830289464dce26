using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Attached objects ignore erase requests, so they survive while the layout is exported.
    /// </summary>
    internal class ExportLayoutOverrule : ObjectOverrule
    {
        /// <summary>
        /// Ignores the erase request of the overruled objects.
        /// </summary>
        public override void Erase(DBObject dbObject, bool erasing)
        {
        }
    }
}

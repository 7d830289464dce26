using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class FieldHelper
    {
        /// <summary>
        /// Replaces the fields of the object (text, attributes, table cells) with their current
        /// values.
        /// </summary>
        public static void SingleObjectConvertFieldsToText(ObjectId objectId)
        {
            using (Transaction trans = objectId.Database.TransactionManager.StartTransaction())
            {
                DBObject obj = trans.GetObject(objectId, OpenMode.ForWrite);
                if (obj is DBText text)
                {
                    text.ConvertFieldToText();
                }
                else if (obj is MText mtext)
                {
                    mtext.ConvertFieldToText();
                }
                trans.Commit();
            }
        }
    }
}

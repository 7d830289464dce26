using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// A table style as the table style page lists it: its name and id.
    /// </summary>
    public class DxTableStyleInfo : ComboBoxIconItem
    {
        public DxTableStyleInfo(string name, ObjectId objectId)
        {
            Text = name;
            ObjectId = objectId;
        }

        public ObjectId ObjectId { get; }
    }
}

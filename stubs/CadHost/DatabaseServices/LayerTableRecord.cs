// Stand-in for the CAD system: a layer: on or off, frozen or thawed, locked or not, hidden (a layer
// that the user interface doesn't list). A name with characters that layer names can't hold is refused.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class LayerTableRecord : SymbolTableRecord
    {
        private string name;

        public new string Name
        {
            get { return name; }
            set
            {
                if (string.IsNullOrWhiteSpace(value) || value.IndexOfAny("<>/\\\":;?*|,=`".ToCharArray()) >= 0)
                    throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.InvalidInput);
                name = value;
                base.Name = value;
            }
        }

        public bool IsOff { get; set; }

        public bool IsFrozen { get; set; }

        public bool IsLocked { get; set; }

        public bool IsHidden { get; set; }

        /// <summary>A copy that is in no drawing yet.</summary>
        public override object Clone()
        {
            var copy = (LayerTableRecord)base.Clone();
            return copy;
        }
    }
}

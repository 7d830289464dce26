// Stand-in for the CAD system: a general property of a type of object (colour, layer, position, ...).
namespace Autodesk.AutoCAD.DataExtraction
{
    public class DxPropertyDescriptor : IDxPropertyDescriptor
    {
        internal DxPropertyDescriptor(string globalName, string displayName)
        {
            GlobalName = globalName;
            DisplayName = displayName;
        }

        /// <summary>The kind of the property is the descriptor's own class.</summary>
        public object PropertyDescriptor => this;

        public string GlobalName { get; }

        public string DisplayName { get; }
    }
}

// Stand-in for the CAD system: a general property of a type of object (colour, layer, position, ...).
namespace Autodesk.AutoCAD.DataExtraction
{
    public class DxPropertyDescriptor : IDxPropertyDescriptor
    {
        internal DxPropertyDescriptor(string globalName, string displayName, string category = "General", System.Type propertyType = null)
        {
            GlobalName = globalName;
            DisplayName = displayName;
            Category = category;
            PropertyType = propertyType ?? typeof(string);
        }

        public string Category { get; }

        public System.Type PropertyType { get; }

        /// <summary>The kind of the property is the descriptor's own class.</summary>
        public object PropertyDescriptor => this;

        public string GlobalName { get; }

        public string DisplayName { get; set; }
    }
}

// Stand-in for the CAD system: a property that an extraction found on a type of object.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxPropertyDescriptor
    {
        /// <summary>The descriptor of the property's kind (a block attribute, a dynamic block property, a general property).</summary>
        object PropertyDescriptor { get; }

        string GlobalName { get; }

        string DisplayName { get; set; }

        /// <summary>The group that the wizard lists the property under (General, Geometry, Attribute).</summary>
        string Category { get; }

        /// <summary>The type of the property's values.</summary>
        System.Type PropertyType { get; }
    }
}

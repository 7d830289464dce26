// Stand-in for the CAD system: a property of a block parameter (its name, the connection that actions
// and tables use, its type and units, and the values of its value set).
namespace Autodesk.AutoCAD.Internal.DatabaseServices
{
    public sealed class BlockParameterPropertyDescriptor
    {
        public string PropertyName { get; internal set; } = "";

        public string ConnectionName { get; internal set; } = "";

        /// <summary>The property's type (DwgDataType).</summary>
        public short PropertyType { get; internal set; }

        /// <summary>The property's units (RangeParser.Unit).</summary>
        public int UnitsType { get; internal set; }

        public bool HasValueSet => ValueSetValues.Length > 0;

        public object[] ValueSetValues { get; internal set; } = new object[0];

        /// <summary>The value set is an increment (Minimum + k * Increment up to Maximum) rather than a list.</summary>
        internal double Increment { get; set; }

        internal double Minimum { get; set; }

        internal double Maximum { get; set; }
    }
}

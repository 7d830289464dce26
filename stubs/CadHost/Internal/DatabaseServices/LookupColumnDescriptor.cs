// Stand-in for the CAD system: a column of a lookup action's table: the property of a block parameter
// (its node in the evaluation graph and its connection) that the column reads or sets.
namespace Autodesk.AutoCAD.Internal.DatabaseServices
{
    public sealed class LookupColumnDescriptor
    {
        public uint ConnectableId { get; set; }

        public string ConnectionName { get; set; } = "";

        /// <summary>The property's type (DwgDataType).</summary>
        public short PropertyType { get; set; }

        /// <summary>The property's units (RangeParser.Unit).</summary>
        public int PropertyUnits { get; set; }

        public bool IsInvertible { get; set; }

        public bool IsOutputColumn { get; set; }

        /// <summary>The value an output column takes when no row matches.</summary>
        public string UnmatchedValue { get; set; } = "";

        internal LookupColumnDescriptor Copy() => (LookupColumnDescriptor)MemberwiseClone();
    }
}

// Stand-in for the CAD system: the IParameter of a block properties table column.
using Autodesk.AutoCAD.Internal.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Exposes a block properties table column as an IParameter, reading its name, type and allowed
    /// values from the column's reference and property descriptor; Dispose does nothing.
    /// </summary>
    internal sealed class TableColumnParameter : IParameter
    {
        private readonly BlockPropertiesTableColumn column;

        internal TableColumnParameter(BlockPropertiesTableColumn column)
        {
            this.column = column;
        }

        public string Name => column.Reference()?.Name ?? "";

        public string Description => column.PropertyName;

        public DwgDataType DataType => (DwgDataType)(column.Property()?.PropertyType ?? 0);

        /// <summary>Angle properties (units 1, RangeParser.Unit.Angular) are angles.</summary>
        public bool Angular => column.Property()?.UnitsType == 1;

        public ParameterValueSet ValueSet
        {
            get
            {
                BlockParameterPropertyDescriptor property = column.Property();
                if (property == null)
                    return null;
                if (property.Increment > 0)
                    return new ParameterValueSetIncrement(property.Minimum, property.Increment, property.Maximum);
                if (!property.HasValueSet)
                    return null;
                var values = new ResultBuffer[property.ValueSetValues.Length];
                for (int i = 0; i < values.Length; i++)
                    values[i] = BlockPropertiesTableRowCollection.Value(DataType, property.ValueSetValues[i]);
                return new ParameterValueSetList(values);
            }
        }

        public DBObject ParameterObject => column.Reference();

        public void Dispose()
        {
        }
    }
}

// Stand-in for the CAD system: a column of a block properties table: a property of a parameter.
using System.Linq;
using Autodesk.AutoCAD.Internal.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockPropertiesTableColumn
    {
        internal BlockPropertiesTableColumn(BlockPropertiesTable table, ObjectId parameterId, string propertyName)
        {
            Table = table;
            ParameterId = parameterId;
            PropertyName = propertyName;
        }

        internal BlockPropertiesTable Table { get; }

        internal ObjectId ParameterId { get; }

        internal string PropertyName { get; }

        public ResultBuffer DefaultValue { get; set; } = new ResultBuffer();

        /// <summary>The value the property takes when no row matches (a custom value).</summary>
        public ResultBuffer UnmatchedValue { get; set; } = new ResultBuffer();

        /// <summary>The values of a column whose property is read-only are given by the block.</summary>
        public bool Editable => Reference() is BlockParameter p && (p.Kind & 1) != 0;

        /// <summary>The column's parameter, or null when it is no longer in the drawing.</summary>
        internal BlockParameter Reference()
        {
            if (ParameterId.IsNull || ParameterId.Database == null)
                return null;
            try
            {
                var parameter = ParameterId.Database.GetObject(ParameterId) as BlockParameter;
                return parameter == null || parameter.IsErased ? null : parameter;
            }
            catch (System.InvalidOperationException)
            {
                return null;
            }
        }

        internal BlockParameterPropertyDescriptor Property() => Reference()?.Properties.FirstOrDefault(p => p.PropertyName == PropertyName);

        internal ResultBuffer CurrentValue() => Reference() is BlockParameter p && p.Values.TryGetValue(PropertyName, out ResultBuffer value) ? value : new ResultBuffer();

        public IParameter Parameter => new TableColumnParameter(this);
    }
}

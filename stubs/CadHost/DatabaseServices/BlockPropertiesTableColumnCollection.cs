// Stand-in for the CAD system: the columns of a block properties table, in order.
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class BlockPropertiesTableColumnCollection
    {
        private readonly BlockPropertiesTable table;
        private readonly List<BlockPropertiesTableColumn> columns = new List<BlockPropertiesTableColumn>();

        internal BlockPropertiesTableColumnCollection(BlockPropertiesTable table)
        {
            this.table = table;
        }

        public int Count => columns.Count;

        public BlockPropertiesTableColumn this[int index] => columns[index];

        /// <summary>A column of the parameter's property of that name (its first property when there is none of that name).</summary>
        public void AddItem(ObjectId parameterId, string propertyName)
        {
            var parameter = parameterId.Database.GetObject(parameterId) as BlockParameter;
            if (parameter == null)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.WrongObjectType);
            var property = parameter.Properties.FirstOrDefault(p => p.PropertyName == propertyName) ?? parameter.Properties.FirstOrDefault();
            var column = new BlockPropertiesTableColumn(table, parameterId, property?.PropertyName ?? "");
            if (parameter.Values.TryGetValue(column.PropertyName, out ResultBuffer value))
                column.DefaultValue = value;
            columns.Add(column);
        }

        internal void Add(BlockPropertiesTableColumn column) => columns.Add(column);

        public bool ContainsColumn(ObjectId parameterId, string propertyName) => columns.Any(c => c.ParameterId == parameterId && c.PropertyName == propertyName);

        public int GetIndex(BlockPropertiesTableColumn column) => columns.IndexOf(column);

        public void Move(BlockPropertiesTableColumn column, int index)
        {
            columns.Remove(column);
            columns.Insert(index, column);
        }

        public void Remove(BlockPropertiesTableColumn column) => columns.Remove(column);
    }
}

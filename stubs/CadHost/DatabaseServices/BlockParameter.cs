// Stand-in for the CAD system: a parameter of a dynamic block, with its properties.
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Internal.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class BlockParameter : Entity
    {
        public string Name { get; internal set; } = "";

        internal List<BlockParameterPropertyDescriptor> Properties { get; } = new List<BlockParameterPropertyDescriptor>();

        public BlockParameterPropertyDescriptor[] PropertyDescription => Properties.ToArray();

        /// <summary>The connection name of the property of that name ("" when it has none).</summary>
        public string GetPropertyConnectionName(string propertyName) => Properties.FirstOrDefault(p => p.PropertyName == propertyName)?.ConnectionName ?? "";

        /// <summary>The parameter's kind (AcAeNetServices.BlockParameterType).</summary>
        internal int Kind { get; set; } = 1;

        /// <summary>The current value of each property, by property name.</summary>
        internal Dictionary<string, ResultBuffer> Values { get; } = new Dictionary<string, ResultBuffer>();
    }
}

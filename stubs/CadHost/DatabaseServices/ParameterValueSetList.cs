// Stand-in for the CAD system: a value set that is a list of values.
using System;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ParameterValueSetList : ParameterValueSet
    {
        internal ParameterValueSetList(ResultBuffer[] values)
        {
            Values = values;
        }

        public ResultBuffer[] Values { get; }

        public override bool ValueIsLegal(ResultBuffer value) => Values.Contains(value);

        /// <summary>The list's value nearest to a number; a text that isn't listed gives the first value.</summary>
        public override ResultBuffer GetClosestLegalValue(ResultBuffer value)
        {
            if (ValueIsLegal(value) || Values.Length == 0)
                return value;
            double? number = Number(value);
            if (number == null)
                return Values[0];
            return Values.OrderBy(v => Math.Abs((Number(v) ?? double.MaxValue) - number.Value)).First();
        }
    }
}

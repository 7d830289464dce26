// Stand-in for the CAD system: a value set of Minimum + k * Increment, up to Maximum.
using System;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ParameterValueSetIncrement : ParameterValueSet
    {
        internal ParameterValueSetIncrement(double minimum, double increment, double maximum)
        {
            Minimum = minimum;
            Increment = increment;
            Maximum = maximum;
        }

        public double Minimum { get; }

        public double Increment { get; }

        public double Maximum { get; }

        public override bool ValueIsLegal(ResultBuffer value)
        {
            double? number = Number(value);
            return number != null && Math.Abs(Closest(number.Value) - number.Value) < 1e-9;
        }

        public override ResultBuffer GetClosestLegalValue(ResultBuffer value)
        {
            double? number = Number(value);
            return number == null ? value : new ResultBuffer(new TypedValue((short)DxfCode.Real, Closest(number.Value)));
        }

        private double Closest(double value)
        {
            double steps = Increment > 0 ? Math.Round((value - Minimum) / Increment) : 0;
            return Math.Min(Maximum, Math.Max(Minimum, Minimum + steps * Increment));
        }
    }
}

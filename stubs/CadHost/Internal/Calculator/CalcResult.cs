// Stand-in for the CAD system: the calculator's result of the asked type.
namespace Autodesk.AutoCAD.Internal.Calculator
{
    public sealed class CalcResult
    {
        public CalcResult(CalcValueType type)
        {
            Type = type;
        }

        public CalcValueType Type { get; }

        public double Value { get; internal set; }
    }
}

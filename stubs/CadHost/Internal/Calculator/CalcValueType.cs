// Stand-in for the CAD system: the type of a calculator value.
namespace Autodesk.AutoCAD.Internal.Calculator
{
    public sealed class CalcValueType
    {
        public ValueTypeEnum Type { get; set; }
    }
}

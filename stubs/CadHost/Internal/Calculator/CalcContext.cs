// Stand-in for the CAD system: the calculator's context (variables); the stand-in's expressions have none.
namespace Autodesk.AutoCAD.Internal.Calculator
{
    public sealed class CalcContext
    {
    }
}

// Stand-in for the CAD system's user interface library: a scale factor along one axis.
namespace Autodesk.Windows
{
    public struct ScaleFactor
    {
        private readonly double value;

        public ScaleFactor(double value)
        {
            this.value = value;
        }

        public double ToDouble() => value;
    }
}

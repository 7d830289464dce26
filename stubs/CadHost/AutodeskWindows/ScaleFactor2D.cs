// Stand-in for the CAD system's user interface library: the horizontal and vertical scale of a form (the screen's DPI over 96).
namespace Autodesk.Windows
{
    public struct ScaleFactor2D
    {
        public ScaleFactor2D(double x, double y)
        {
            X = new ScaleFactor(x);
            Y = new ScaleFactor(y);
        }

        public ScaleFactor X { get; }

        public ScaleFactor Y { get; }

        public static ScaleFactor2D One => new ScaleFactor2D(1.0, 1.0);
    }
}

// Stand-in for the CAD system: the exposure settings of a view.
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class ToneOperatorParameters
    {
        public double Brightness { get; set; } = 50;

        public double Contrast { get; set; } = 50;

        public double MidTones { get; set; } = 1;

        public int ExteriorDaylight { get; set; }
    }
}

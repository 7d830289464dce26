// Stand-in for the CAD system: a flip parameter of a dynamic block (0: base state, 1: flipped).
namespace Autodesk.AutoCAD.DatabaseServices
{
    public class BlockFlipParameter : BlockParameter
    {
        public string BaseStateLabel { get; internal set; } = "Not Flipped";

        public string FlippedStateLabel { get; internal set; } = "Flipped";
    }
}

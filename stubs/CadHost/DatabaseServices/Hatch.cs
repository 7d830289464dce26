// Stand-in for the CAD system: a hatch: a pattern or solid fill inside boundaries (drawn by its boundary here).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Hatch : Entity
    {
        public bool IsSolidFill { get; set; }

        public bool IsGradient { get; set; }

        public double PatternScale { get; set; } = 1;

        public double PatternSpace { get; set; } = 1;

        public HatchPatternType PatternType { get; set; } = HatchPatternType.PreDefined;

        public bool Associative { get; set; }
    }
}

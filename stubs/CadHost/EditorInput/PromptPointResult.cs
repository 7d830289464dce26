// Stand-in for the CAD system: the answer to a point prompt.
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.EditorInput
{
    public sealed class PromptPointResult : PromptResult
    {
        internal PromptPointResult(PromptStatus status, Point3d value, string stringResult = null)
            : base(status, stringResult)
        {
            Value = value;
        }

        public Point3d Value { get; }
    }
}

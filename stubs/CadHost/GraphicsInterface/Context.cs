// Stand-in for the CAD system: the context of a drawing: its database and how it is made.
using System;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class Context
    {
        public abstract LineWeight ByBlockLineWeight { get; }
        public abstract ObjectId ByBlockPlotStyleNameId { get; }
        public abstract Database Database { get; }
        public abstract void DisableFastMoveDrag();
        public abstract EntityColor EffectiveColor { get; }
        public abstract bool IsBoundaryClipping { get; }
        public abstract bool IsNesting { get; }
        public abstract bool IsPlotGeneration { get; }
        public abstract bool IsPostScriptOut { get; }
        public abstract bool SupportsTrueTypeText { get; }
    }
}

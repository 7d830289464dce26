// Stand-in for the CAD system: what a world draw and a viewport draw share.
using System;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class CommonDraw
    {
        public abstract Context Context { get; }
        public abstract double Deviation(DeviationType devType, Point3d pointOnCurve);
        public abstract bool IsDragging { get; }
        public abstract int NumberOfIsolines { get; }
        public abstract Geometry RawGeometry { get; }
        public abstract bool RegenAbort { get; }
        public abstract RegenType RegenType { get; }
        public abstract SubEntityTraits SubEntityTraits { get; }
    }
}

// Stand-in for the CAD system: the view of a viewport: its transforms and camera.
using System;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    /// <summary>
    /// In this stub the class derives straight from object, unlike the CAD system's class, which
    /// derives from RXObject.
    /// </summary>
    public abstract class Viewport
    {
        public abstract int AcadWindowId { get; }
        public abstract Point3d CameraLocation { get; }
        public abstract Point3d CameraTarget { get; }
        public abstract Vector3d CameraUpVector { get; }
        public abstract Extents2d DeviceContextViewportCorners { get; }
        public abstract Point3d DoInversePerspective(Point3d value);
        public abstract Point3d DoPerspective(Point3d value);
        public abstract Matrix3d EyeToModelTransform { get; }
        public abstract Matrix3d EyeToWorldTransform { get; }
        public abstract FrontAndBackClipping FrontAndBackClipping { get; }
        public abstract Point2d GetNumPixelsInUnitSquare(Point3d givenWorldPoint);
        public abstract bool IsPerspective { get; }
        public abstract bool LayerVisible(ObjectId idLayer);
        public abstract double LinetypeGenerationCriteria { get; }
        public abstract double LinetypeScaleMultiplier { get; }
        public abstract Matrix3d ModelToEyeTransform { get; }
        public abstract Vector3d ViewDirection { get; }
        public abstract IntPtr ViewportId { get; }
        public abstract Matrix3d WorldToEyeTransform { get; }
    }
}

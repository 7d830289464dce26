// Stand-in for the CAD system: a viewport of a layout: a window on the paper (centre, width, height) onto model space (view centre, view height, twist); its scale is its height over the view height.
// Number 1 is the paper space view itself; the others show model space, with the layers frozen in them.
using System;
using System.Collections;
using System.Collections.Generic;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Holds a layout viewport as plain settable values with fixed defaults: paper window, model
    /// view, clipping, lighting, grid, snap and UCS icon. Setting CustomScale to 0.5 with Height 10
    /// makes ViewHeight 20. An unset visual style reads as the database's default. Frozen layers
    /// sit in a private list without duplicates, which CopyCollections replaces by a copy.
    /// TransformBy only moves the centre and multiplies width and height by the matrix scale.
    /// </summary>
    public sealed class Viewport : Entity
    {
        private List<ObjectId> frozenLayers = new List<ObjectId>();

        public Point3d CenterPoint { get; set; }

        public double Width { get; set; }

        public double Height { get; set; }

        public Point2d ViewCenter { get; set; }

        public double ViewHeight { get; set; } = 1;

        public Point3d ViewTarget { get; set; }

        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;

        public double TwistAngle { get; set; }

        /// <summary>Paper units per model unit.</summary>
        public double CustomScale
        {
            get => Height / ViewHeight;
            set => ViewHeight = Height / value;
        }

        /// <summary>The viewport's number: 1 for the paper space viewport, from 2 on for the others in their order; -1 when off.</summary>
        public int Number { get; internal set; } = -1;

        public bool On { get; set; } = true;

        public bool Locked { get; set; }

        public bool NonRectClipOn { get; set; }

        public ObjectId NonRectClipEntityId { get; set; }

        public AnnotationScale AnnotationScale { get; set; } = new AnnotationScale { Name = "1:1" };

        public bool FrontClipOn { get; set; }

        public bool BackClipOn { get; set; }

        public double FrontClipDistance { get; set; }

        public double BackClipDistance { get; set; }

        public bool PerspectiveOn { get; set; }

        public double LensLength { get; set; } = 50;

        public double Elevation { get; set; }

        private ObjectId visualStyleId;

        public ObjectId VisualStyleId
        {
            get => visualStyleId.IsNull && Database != null ? Database.DefaultVisualStyle : visualStyleId;
            set => visualStyleId = value;
        }

        public bool DefaultLightingOn { get; set; } = true;

        public int DefaultLightingType { get; set; } = 1;

        public double Brightness { get; set; }

        public double Contrast { get; set; }

        public ToneOperatorParameters ToneOperatorParameters { get; set; } = new ToneOperatorParameters();

        public int CircleSides { get; set; } = 1000;

        public bool GridOn { get; set; }

        public bool GridAdaptive { get; set; } = true;

        public bool GridBoundToLimits { get; set; }

        public bool GridFollow { get; set; }

        public bool GridSubdivisionRestricted { get; set; } = true;

        public int GridMajor { get; set; } = 5;

        public Vector2d GridIncrement { get; set; } = new Vector2d(0.5, 0.5);

        public bool SnapOn { get; set; }

        public bool SnapIsometric { get; set; }

        public int SnapIsoPair { get; set; }

        public double SnapAngle { get; set; }

        public Point2d SnapBasePoint { get; set; }

        public Vector2d SnapIncrement { get; set; } = new Vector2d(0.5, 0.5);

        public bool UcsFollowModeOn { get; set; }

        public bool UcsIconAtOrigin { get; set; } = true;

        public bool UcsIconVisible { get; set; } = true;

        /// <summary>Takes the view (window on paper, view centre and height, twist) of another viewport.</summary>
        internal void CopyViewFrom(Viewport other)
        {
            CenterPoint = other.CenterPoint;
            Width = other.Width;
            Height = other.Height;
            ViewCenter = other.ViewCenter;
            ViewHeight = other.ViewHeight;
            TwistAngle = other.TwistAngle;
        }

        public void FreezeLayersInViewport(IEnumerator layerIds)
        {
            while (layerIds.MoveNext())
                if (!frozenLayers.Contains((ObjectId)layerIds.Current))
                    frozenLayers.Add((ObjectId)layerIds.Current);
        }

        public void ThawLayersInViewport(IEnumerator layerIds)
        {
            while (layerIds.MoveNext())
                frozenLayers.Remove((ObjectId)layerIds.Current);
        }

        public void ThawAllLayersInViewport()
        {
            frozenLayers.Clear();
        }

        public bool IsLayerFrozenInViewport(ObjectId layerId) => frozenLayers.Contains(layerId);

        internal IEnumerable<ObjectId> FrozenLayers => frozenLayers;

        public override Extents3d GeometricExtents => new Extents3d(new Point3d(CenterPoint.X - Width / 2, CenterPoint.Y - Height / 2, CenterPoint.Z), new Point3d(CenterPoint.X + Width / 2, CenterPoint.Y + Height / 2, CenterPoint.Z));

        public override void TransformBy(Matrix3d transform)
        {
            double s = transform.GetScale();
            CenterPoint = CenterPoint.TransformBy(transform);
            Width *= s;
            Height *= s;
        }

        internal override void CopyCollections()
        {
            base.CopyCollections();
            frozenLayers = new List<ObjectId>(frozenLayers);
        }
    }
}

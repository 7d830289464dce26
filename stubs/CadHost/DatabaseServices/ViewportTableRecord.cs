// Stand-in for the CAD system: a model-space view (the active one is *Active).
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    /// <summary>
    /// Holds a model-space view record as settable values with fixed defaults, among them a 12 by 9
    /// view and number 2. An unset visual style reads as the database's default one when the record
    /// has a database.
    /// </summary>
    public sealed class ViewportTableRecord : SymbolTableRecord
    {
        public Point2d CenterPoint { get; set; }

        public double Height { get; set; } = 9;

        public double Width { get; set; } = 12;

        public Point3d Target { get; set; }

        public Vector3d ViewDirection { get; set; } = Vector3d.ZAxis;

        public double ViewTwist { get; set; }

        public int Number { get; internal set; } = 2;

        public double LensLength { get; set; } = 50;

        public bool PerspectiveEnabled { get; set; }

        public double FrontClipDistance { get; set; }

        public double BackClipDistance { get; set; }

        public bool FrontClipEnabled { get; set; }

        public bool BackClipEnabled { get; set; }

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

        public bool GridEnabled { get; set; }

        public bool GridAdaptive { get; set; } = true;

        public bool GridBoundToLimits { get; set; }

        public bool GridFollow { get; set; }

        public bool GridSubdivisionRestricted { get; set; } = true;

        public int GridMajor { get; set; } = 5;

        public Point2d GridIncrements { get; set; } = new Point2d(0.5, 0.5);

        public bool SnapEnabled { get; set; }

        public bool IsometricSnapEnabled { get; set; }

        public short SnapPair { get; set; }

        public double SnapAngle { get; set; }

        public Point2d SnapBase { get; set; }

        public Point2d SnapIncrements { get; set; } = new Point2d(0.5, 0.5);

        public bool UcsFollowMode { get; set; }

        public bool IconAtOrigin { get; set; } = true;

        public bool IconEnabled { get; set; } = true;
    }
}

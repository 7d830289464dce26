// Stand-in for the CAD system: a multileader style (its settings are kept, not drawn).
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class MLeaderStyle : DBObject
    {
        public string Name { get; set; }

        public ObjectId ArrowSymbolId { get; set; }

        public ObjectId BlockId { get; set; }

        public ObjectId TextStyleId { get; set; }

        public ObjectId LeaderLineTypeId { get; set; }

        public double ArrowSize { get; set; } = 0.18;

        public double BlockRotation { get; set; }

        public Autodesk.AutoCAD.Geometry.Scale3d BlockScale { get; set; } = new Autodesk.AutoCAD.Geometry.Scale3d(1);

        public double BreakSize { get; set; } = 0.125;

        public double DoglegLength { get; set; } = 0.36;

        public double LandingGap { get; set; } = 0.09;

        public double Scale { get; set; } = 1;

        public double TextHeight { get; set; } = 0.18;

        public Color BlockColor { get; set; } = Color.FromColorIndex(ColorMethod.ByBlock, 0);

        public Color LeaderLineColor { get; set; } = Color.FromColorIndex(ColorMethod.ByBlock, 0);

        public Color TextColor { get; set; } = Color.FromColorIndex(ColorMethod.ByBlock, 0);

        public int BlockConnectionType { get; set; }

        public int ContentType { get; set; } = 2;

        public int DrawLeaderOrderType { get; set; }

        public int DrawMLeaderOrderType { get; set; }

        public int FirstSegmentAngleConstraint { get; set; }

        public int SecondSegmentAngleConstraint { get; set; }

        public int LeaderLineType { get; set; } = 1;

        public LineWeight LeaderLineWeight { get; set; } = LineWeight.ByBlock;

        public int MaxLeaderSegmentsPoints { get; set; } = 2;

        public int TextAlignmentType { get; set; }

        public int TextAngleType { get; set; } = 1;

        public bool TextAlignAlwaysLeft { get; set; }

        public bool EnableBlockRotation { get; set; } = true;

        public bool EnableBlockScale { get; set; } = true;

        public bool EnableDogleg { get; set; } = true;

        public bool EnableFrameText { get; set; }

        public bool EnableLanding { get; set; } = true;

        public MText DefaultMText { get; set; }

        private int leftAttachment = 1, rightAttachment = 1;

        /// <summary>
        /// Only a left value and a right value are kept, so top, bottom and unknown directions all
        /// read and write the right one, whereas AutoCAD keeps the top and bottom attachments
        /// apart.
        /// </summary>
        public int GetTextAttachmentType(LeaderDirectionType leaderDirection) => leaderDirection == LeaderDirectionType.LeftLeader ? leftAttachment : rightAttachment;

        public void SetTextAttachmentType(int textAttachmentType, LeaderDirectionType leaderDirection)
        {
            if (leaderDirection == LeaderDirectionType.LeftLeader)
                leftAttachment = textAttachmentType;
            else
                rightAttachment = textAttachmentType;
        }
    }
}

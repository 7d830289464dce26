/*
 * Draws a scaled preview of a multiline style inside a sunken panel. The owner assigns a style
 * through PreviewStyle, which takes ownership of it and triggers a repaint. Each paint reads the
 * display background color and fits a 640:120 box into the client area. It then maps every
 * element's offset to a horizontal line and adds miters, square or round caps and inner arcs as
 * the style's flags ask. The helper methods only turn computed points into line segments; all
 * layout happens in OnPaint.
 */
#pragma warning disable 1591

using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.AltaTix
{
    public class MlineStylePreviewControl : Panel
    {
        private System.ComponentModel.Container components;
        /// <summary>
        /// Owned by this control: replacing it through PreviewStyle or disposing the control
        /// disposes the style held here.
        /// </summary>
        private Autodesk.AutoCAD.DatabaseServices.MlineStyle style_;

        #region Constructors and Destructors
        public MlineStylePreviewControl()
        {
            InitializeComponent();
            BorderStyle = BorderStyle.Fixed3D;
            style_ = null;
        }

        protected override void Dispose(bool disposing) 
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            // Going through the setter disposes the previewed style even when disposing is false.
            PreviewStyle = null;
            base.Dispose(disposing);
        }
        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
        }
        #endregion

        #region Properties
        public Autodesk.AutoCAD.DatabaseServices.MlineStyle PreviewStyle
        {
            get
            {
                return style_;
            }
            set 
            {
                // Only a different object replaces and disposes the old one; assigning the same
                // style again keeps it alive but still repaints.
                if (style_ != value)
                {
                    if (style_ != null)
                    {
                        style_.Dispose();
                    }
                    style_ = value;
                }
                Invalidate();
            }
        }
        #endregion

        #region Privates
        private System.Drawing.Color ColorForElem(
            Autodesk.AutoCAD.DatabaseServices.MlineStyle style, int i)
        {
            System.Drawing.Color color = style.Elements[i].Color.ColorValue;
            // The element color is adjusted relative to BackColor, which OnPaint sets from the
            // display background before any element is drawn.
            Autodesk.AutoCAD.Internal.MlinesMgdServices.AdjustColorToBackground(ref color, BackColor);

            return color;
        }

        private void DrawCapsAndJoints(Graphics gfx,
                                       float x0, float y0, float x1, float y1,
                                       System.Drawing.Color c0, System.Drawing.Color c1)
        {
            if ((x1 == 0) || (x0 == 0)) return; // not doing anything - so skip

            // Colors are compared by ARGB value rather than Color equality, so a named color and
            // the same unnamed color still give one solid segment.
            if (c0.ToArgb() == c1.ToArgb())
            {
                gfx.DrawLine(new Pen(c0), (float)x0, (float)y0, (float)x1, (float)y1);
                return;
            }

            // Otherwise the segment splits at its midpoint: the half from (x0,y0) uses c0 and the
            // half ending at (x1,y1) uses c1.
            float x = (x0 + x1) / 2;
            float y = (y0 + y1) / 2;
            gfx.DrawLine(new Pen(c0), (float)x0, (float)y0, (float)x, (float)y);
            gfx.DrawLine(new Pen(c1), (float)x, (float)y, (float)x1, (float)y1);
        }

        private void DrawImageArcs(Graphics gfx,
                                   float x0, float y0, float x1, float y1,
                                   System.Drawing.Color c1, System.Drawing.Color c2,
                                   float xMax, float yMax, float ang)
        {
            // The two points are ends of a diameter: the center is their midpoint and the radius
            // half their distance. After this, x1 and y1 serve as the moving end point.
            float xCenter = (x0 + x1) / 2;
            float yCenter = (y0 + y1) / 2;
            float radius = (float)System.Math.Sqrt(System.Math.Pow(x0 - xCenter, 2) + System.Math.Pow(y0 - yCenter, 2));
            // Fifty steps of 2π/100 sweep π, a half circle. For ang = π/2 the first new point sits
            // at π/2 + π/50 and the last at 3π/2.
            for (int i = 1; i <= 50; i++)
            {
                double angle = ang + (i * 2 * System.Math.PI / 100);
                x1 = xCenter + radius * (float)System.Math.Cos(angle);
                y1 = yCenter - radius * (float)System.Math.Sin(angle);
                // Each point is clamped to 0..xMax and 0..yMax, so a large arc flattens against
                // the client edges instead of leaving them.
                x1 = System.Math.Max(x1, 0);
                x1 = System.Math.Min(x1, xMax);
                y1 = System.Math.Max(y1, 0);
                y1 = System.Math.Min(y1, yMax);
                
                // Points above the center's height take c1 and the rest c2, so the arc changes
                // color where it crosses that height.
                System.Drawing.Color c = y1 < yCenter ? c1 : c2;
                gfx.DrawLine(new Pen(c), (float)x0, (float)y0, (float)x1, (float)y1);
                x0 = x1; y0 = y1;
            }
        }
        #endregion

        #region Overrides
        protected override void OnResize(System.EventArgs e)
        {
            Invalidate();
            base.OnResize(e);
        }
       
        /// <summary>
        /// Shrinks one axis symmetrically until width/height equals desiredAspectRatio, keeping the
        /// box centered. With 200 by 100 and a ratio of 640/120 (about 5.33), 2 is below the ratio,
        /// so 31.25 is taken from both top and bottom, leaving 200 by 37.5. A height of zero or
        /// less changes nothing.
        /// </summary>
        private void maintainAspectRatio(ref float xLeft, ref float yTop,
                                         ref float xRight, ref float yBottom,
                                         float desiredAspectRatio)
        {
            float w = xRight - xLeft;
            float h = yBottom - yTop;
            if (h > 0)
            {
                float adjustment;
                if ((w / h) > desiredAspectRatio)
                {
                    adjustment = (w - (desiredAspectRatio * h)) / 2;
                    xLeft = xLeft + adjustment;
                    xRight = xRight - adjustment;
                }
                else
                {
                    adjustment = (h - (w / desiredAspectRatio)) / 2;
                    yTop = yTop + adjustment;
                    yBottom = yBottom - adjustment;
                }
            }
        }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs pe)
        {
            Autodesk.AutoCAD.Colors.Color bg = new Autodesk.AutoCAD.Colors.Color();
            // This must run before drawing, because ColorForElem adjusts each element color
            // against BackColor.
            Autodesk.AutoCAD.Internal.MlinesMgdServices.GetDisplayBGColor(bg);
            BackColor = bg.ColorValue;

            Graphics gfx = pe.Graphics;
            Brush br = new SolidBrush(BackColor);
            gfx.FillRectangle(br, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1);

            float yTop = ClientSize.Height * 0.1f;
            float yBottom = ClientSize.Height * 0.9f;
            float xLeft = ClientSize.Width * 0.08f;
            float xRight = ClientSize.Width * 0.92f;
            maintainAspectRatio(ref xLeft, ref yTop, ref xRight, ref yBottom, 640f / 120f);

            if ((style_ != null) && (style_.Elements.Count > 0))
            {
                // Each end's angle away from the perpendicular: a 90° end angle gives 0, whose
                // tangent adds no shift, so those ends line up.
                float mlineStartOffset = (float)(System.Math.PI/2.0 - style_.StartAngle);
                float mlineEndOffset = (float)(System.Math.PI/2.0 - style_.EndAngle);
                
                // Draw the image
                float[] elemXLeft = new float[style_.Elements.Count];
                float[] elemXRight = new float[style_.Elements.Count];
                float[] elemY = new float[style_.Elements.Count];
                Autodesk.AutoCAD.DatabaseServices.MlineStyleElement elemFirst = style_.Elements[0];
                Autodesk.AutoCAD.DatabaseServices.MlineStyleElement elemLast = style_.Elements[style_.Elements.Count - 1];
                float totalRange = (float)System.Math.Abs(elemFirst.Offset - elemLast.Offset);
                float scaleFactor = (totalRange != 0) ? ((yBottom - yTop) / totalRange) : 1.0f;
                for (int i = 0; (i < style_.Elements.Count); i++)
                {
                    Autodesk.AutoCAD.DatabaseServices.MlineStyleElement elem = style_.Elements[i];
                    if (totalRange != 0)
                    {
                        // The first element sits at yTop, and each element lies lower by its
                        // offset distance below the first. With offsets 0.5 and -0.5 in a box from
                        // 10 to 47.5, the scale is 37.5 and the second line lands at 47.5.
                        elemY[i] = (float)(yTop + ((elemFirst.Offset - elem.Offset) * scaleFactor));
                        // On a slanted end, the shift grows with distance from the element that
                        // stays on the box edge. The slant's sign picks whether that is the first
                        // or the last element, and Abs keeps the shift inward.
                        float deltaStart = mlineStartOffset < 0 ? (float)(elemFirst.Offset - elem.Offset) : (float)(elem.Offset - elemLast.Offset);
                        elemXLeft[i] = (float)(xLeft + System.Math.Abs(scaleFactor * deltaStart * System.Math.Tan(mlineStartOffset)));
                        float deltaEnd = mlineEndOffset > 0 ? (float)(elemFirst.Offset - elem.Offset) : (float)(elem.Offset - elemLast.Offset);
                        elemXRight[i] = (float)(xRight - System.Math.Abs(scaleFactor * deltaEnd * System.Math.Tan(mlineEndOffset)));
                    }
                    else
                    {
                        elemXLeft[i] = xLeft;
                        elemXRight[i] = xRight;
                        elemY[i] = ClientSize.Height / 2.0f;
                    }

                    // A steep slant can push the two ends past each other; such an element is not
                    // drawn, though its ends still feed the caps and arcs.
                    if (elemXRight[i] > elemXLeft[i])
                    {
                        System.Drawing.Color color = ColorForElem(style_, i);
                        gfx.DrawLine(new Pen(color), elemXLeft[i], elemY[i], elemXRight[i], elemY[i]);
                    }
                }

                // Caps and miters join only the outermost elements, the first and the last.
                if (style_.Elements.Count >= 2)
                {
                    // The corners & Miters (if any)
                    float x1Left = elemXLeft[0];
                    float x1Right = elemXRight[0];
                    float y1 = elemY[0];
                    float x2Mid = (elemXLeft[0] + elemXRight[0]) / 2;
                    System.Drawing.Color c1 = ColorForElem(style_, 0);

                    int i2 = (style_.Elements.Count - 1);
                    float x2Left = elemXLeft[i2];
                    float x2Right = elemXRight[i2];
                    float y2 = elemY[i2];
                    float x1Mid = (elemXLeft[i2] + elemXRight[i2]) / 2;
                    System.Drawing.Color c2 = ColorForElem(style_, i2);

                    if (style_.ShowMiters)
                    {
                        DrawCapsAndJoints(gfx, x2Mid, y1, x1Mid, y2, c1, c2);
                    }

                    if (style_.StartSquareCap)
                    {
                        DrawCapsAndJoints(gfx, x1Left, y1, x2Left, y2, c1, c2);
                    }

                    if (style_.EndSquareCap)
                    {
                        DrawCapsAndJoints(gfx, x1Right, y1, x2Right, y2, c1, c2);
                    }

                    // The half circle's diameter joins the left ends of the outer lines, and its
                    // start angle π/2 - mlineStartOffset equals StartAngle.
                    if (style_.StartRoundCap)
                    {
                        DrawImageArcs(gfx, x1Left, y1, x2Left, y2, c1, c2, ClientSize.Width, ClientSize.Height,
                                      (float)(System.Math.PI/2.0 - mlineStartOffset));
                    }
                    
                    if (style_.EndRoundCap)
                    {
                        // The end cap passes yBottom and yTop instead of the element y values, and
                        // its start angle 3π/2 - mlineEndOffset equals π + EndAngle.
                        DrawImageArcs(gfx, x2Right, yBottom, x1Right, yTop, c1, c2, ClientSize.Width, ClientSize.Height,
                                      (float)(3.0 * System.Math.PI / 2.0 - mlineEndOffset));
                    }
                }

                // Inner arcs need at least four elements so that an inner pair exists between the
                // outer two.
                if ((3 < style_.Elements.Count) && (style_.StartInnerArcs || style_.EndInnerArcs))
                {
                    // The arcs (if any)
                    float startOff = (float)(System.Math.PI / 2.0 - mlineStartOffset);
                    float endOff = (float)(3.0 * System.Math.PI / 2.0 - mlineEndOffset);

                    // Pairs each inner element with its mirror: 5 elements give one pair (1,3),
                    // leaving the middle one alone; 6 elements give (1,4) and (2,3).
                    for (int j = 1; j <= (style_.Elements.Count - 2) / 2; j++)
                    {
                        int j2 = (style_.Elements.Count - 1 - j);
                        System.Drawing.Color c1 = ColorForElem(style_, j);
                        System.Drawing.Color c2 = ColorForElem(style_, j2);
                        
                        if (style_.StartInnerArcs)
                        {
                            DrawImageArcs(gfx, elemXLeft[j], elemY[j], elemXLeft[j2], elemY[j2], c1, c2, ClientSize.Width, ClientSize.Height, startOff);
                        }

                        if (style_.EndInnerArcs)
                        {
                            DrawImageArcs(gfx, elemXRight[j2], elemY[j2], elemXRight[j], elemY[j], c1, c2, ClientSize.Width, ClientSize.Height, endOff);
                        }
                    }
                }
            }

            // Runs after the custom drawing, so Paint handlers draw on top of the preview.
            base.OnPaint(pe);
        }
        #endregion
    }
}

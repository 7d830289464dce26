// Stand-in for the DevExpress WinForms control library (not served by any registry): plain WinForms behaviour, called members only.
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils.Drawing
{
    /// <summary>Draws one kind of element (panel, border or button) in the colours of a skin.</summary>
    public class ObjectPainter
    {
        private readonly int kind;
        private readonly Color color;

        internal ObjectPainter(int kind, Color color)
        {
            this.kind = kind;
            this.color = color;
        }

        public void DrawObject(StyleObjectInfoArgs info)
        {
            Graphics g = info.Cache.Graphics;
            switch (kind)
            {
                case 0:
                    using (Brush brush = new SolidBrush(color))
                    {
                        g.FillRectangle(brush, info.Bounds);
                    }
                    break;
                case 1:
                    ControlPaint.DrawBorder(g, info.Bounds, ControlPaint.Dark(color), ButtonBorderStyle.Solid);
                    break;
                default:
                    using (Brush brush = new SolidBrush(ControlPaint.Light(color)))
                    {
                        g.FillRectangle(brush, info.Bounds);
                    }
                    ControlPaint.DrawBorder(g, info.Bounds, ControlPaint.Dark(color), ButtonBorderStyle.Outset);
                    break;
            }
        }
    }
}

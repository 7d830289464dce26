// Stand-in for the CAD system: something that draws itself into the graphics system.
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.GraphicsInterface
{
    public abstract class Drawable : RXObject
    {
        protected Drawable()
        {
        }

        protected Drawable(System.IntPtr unmanagedPointer, bool autoDelete)
            : base(unmanagedPointer, autoDelete)
        {
        }

        /// <summary>Sets the traits of what it draws; returns the drawable's flags (0).</summary>
        public virtual int SetAttributes(DrawableTraits traits) => 0;

        /// <summary>Draws what does not depend on the view; true when that is all of it.</summary>
        public virtual bool WorldDraw(WorldDraw wd) => true;

        public virtual void ViewportDraw(ViewportDraw vd)
        {
        }
    }
}

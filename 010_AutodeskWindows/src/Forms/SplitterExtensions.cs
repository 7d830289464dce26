/*
 * Scales a Splitter's MinSize and MinExtra with its container's auto-scaling and sets a size
 * cursor from its docking. Per-splitter Data comes from a shared collection keyed by splitter and
 * container. When enabled, it scales once by the parent's absolute factor unless the container is
 * mid-scale. After that, each OnParentPostContainerScale callback scales again by that step's
 * relative factor.
 */
using System;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms;

public static class SplitterExtensions
{
    private static readonly ControlExtensionDataCollection<Splitter, Data> _collection = new();

    public static void EnableAutoScaleMin(this Splitter splitter, ContainerControl container)
    {
        if (splitter is null)
            throw new ArgumentNullException(nameof(splitter));
        if (container is null)
            throw new ArgumentNullException(nameof(container));

        _collection.GetCreateData(splitter, container).EnableAutoScaleMin();
    }

    public static void UseSystemSizeCursor(this Splitter splitter)
    {
        if (splitter is null)
            throw new ArgumentNullException(nameof(splitter));

        Data.UseSystemSizeCursor(splitter);
    }

    private sealed class Data : ControlExtensionDataPost<Splitter>
    {
        private bool _enableAutoScaleMin;

        protected internal override void Detach(Splitter component)
        {
            _enableAutoScaleMin = false;

            base.Detach(component);
        }

        public void EnableAutoScaleMin()
        {
            if (_enableAutoScaleMin)
                return;

            _enableAutoScaleMin = true;
            // While ParentData reports ContainerScaling, this is skipped and the scaling is left
            // to OnParentPostContainerScale.
            if (!ParentData.ContainerScaling)
                ScaleMin(ParentData.AbsoluteFactor);
        }

        protected override void OnParentPostContainerScale(object sender, ContainerScaleEventArgs e)
        {
            if (_enableAutoScaleMin)
                ScaleMin(e.RelativeFactor);
        }

        private void ScaleMin(ScaleFactor2D factor)
        {
            // A factor of One changes nothing, so both writes are skipped.
            if (factor == ScaleFactor2D.One)
                return;

            // Left- and Right-docked splitters resize widths, so they use X; all other docks use
            // Y. E.g. MinSize 25 and MinExtra 25 on a Top dock with Y = 2 become 50 and 50.
            var scale = Vertical(Component) ? factor.X : factor.Y;
            Component.MinExtra *= scale;
            Component.MinSize *= scale;
        }

        public static void UseSystemSizeCursor(Splitter splitter)
        {
            // Left and Right docks drag sideways (SizeWE); Top, Bottom, Fill and None docks get
            // SizeNS.
            splitter.Cursor = Vertical(splitter) ? Cursors.SizeWE : Cursors.SizeNS;
        }

        private static bool Vertical(Splitter splitter)
        {
            return splitter.Dock switch
            {
                DockStyle.Left or DockStyle.Right => true,
                _ => false
            };
        }
    }
}

/*
 * Keeps a SplitContainer's panel minimum sizes in step with its container's auto-scaling, and sets
 * splitter cursors from orientation. EnableAutoScaleMinSize fetches or creates per-control Data
 * from a shared collection keyed by the SplitContainer and its container. On enabling, and on each
 * OnParentPreContainerScale callback, Data records the current minimums with a factor and zeroes
 * them. On the SplitContainer's next own Layout event it writes the scaled minimums back. It then
 * raises ControlAutoScaleCompleted for the parent data it registered with.
 */
using System;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms;

public static class SplitContainerExtensions
{
    private static readonly ControlExtensionDataCollection<SplitContainer, Data> _collection = new();

    public static void EnableAutoScaleMinSize(this SplitContainer split, ContainerControl container)
    {
        if (split is null)
            throw new ArgumentNullException(nameof(split));
        if (container is null)
            throw new ArgumentNullException(nameof(container));

        _collection.GetCreateData(split, container).EnableAutoScaleMinSize();
    }

    public static void UseSystemSizeCursor(this SplitContainer split)
    {
        if (split is null)
            throw new ArgumentNullException(nameof(split));

        // A fixed splitter cannot be dragged, so it gets the default cursor. Horizontal
        // orientation stacks the panels, so the bar resizes up and down (SizeNS); Vertical resizes
        // left and right (SizeWE).
        if (split.IsSplitterFixed)
            split.Cursor = Cursors.Default;
        else
            switch (split.Orientation)
            {
                case Orientation.Horizontal:
                    split.Cursor = Cursors.SizeNS;
                    break;
                case Orientation.Vertical:
                    split.Cursor = Cursors.SizeWE;
                    break;
            }

        // Panels are reset to Default so they don't take on the size cursor just set on the
        // SplitContainer, since child controls inherit Cursor from their parent.
        split.Panel1.Cursor = Cursors.Default;
        split.Panel2.Cursor = Cursors.Default;
    }

    private sealed class Data : ControlExtensionDataPre<SplitContainer>, IControlExtensionAutoScaleCompleted
    {
        private bool _enableAutoScaleMinSize;
        /// <summary>
        /// Pending minimums: Item1 and Item2 are Panel1MinSize and Panel2MinSize captured before
        /// zeroing, and Item3 is the factor to apply; null when nothing is pending.
        /// </summary>
        private Tuple<int, int, ScaleFactor2D>? _enableAutoScaleMinSizeData;

        public event EventHandler? ControlAutoScaleCompleted;

        private void Component_Layout(object sender, LayoutEventArgs e)
        {
            // Layout also fires for child layouts, so only a layout of the SplitContainer itself
            // applies the record. Clearing the field first makes the apply one-shot.
            if (e.AffectedComponent != Component)
                return;
            if (_enableAutoScaleMinSizeData is null)
                return;

            var data = _enableAutoScaleMinSizeData;
            _enableAutoScaleMinSizeData = null;

            // Vertical orientation puts the panels side by side, so the minimums are widths scaled
            // by X; Horizontal uses Y. E.g. minimums 25 and 40 with X = 2 become 50 and 80.
            var scale = Component.Orientation == Orientation.Vertical ? data.Item3.X : data.Item3.Y!;
            // An InvalidOperationException from either setter is ignored, so the completion event
            // is still raised even when a scaled value was not applied.
            try
            {
                Component.Panel1MinSize = data.Item1 * scale;
                Component.Panel2MinSize = data.Item2 * scale;
            }
            catch (InvalidOperationException)
            {
                // ignore
            }

            ControlAutoScaleCompleted?.Invoke(this, EventArgs.Empty);
        }

        protected internal override void Detach(SplitContainer component)
        {
            // Unhooking is only needed if EnableAutoScaleMinSize subscribed; resetting the flag
            // lets a later attach enable again.
            if (_enableAutoScaleMinSize)
            {
                Component.Layout -= Component_Layout;
                ParentData.ControlAutoScaleCompleted.Remove(this);
                _enableAutoScaleMinSize = false;
            }

            base.Detach(component);
        }

        public void EnableAutoScaleMinSize()
        {
            if (_enableAutoScaleMinSize)
                return;

            _enableAutoScaleMinSize = true;
            Component.Layout += Component_Layout;
            ParentData.ControlAutoScaleCompleted.Add(this);

            // Applies the parent's absolute factor once, so minimums set before enabling are
            // brought up to the scaling the container already has.
            ScaleMinSizeData(ParentData.AbsoluteFactor);
        }

        protected override void OnParentPreContainerScale(object sender, ContainerScaleEventArgs e)
        {
            ScaleMinSizeData(e.RelativeFactor);
        }

        private void ScaleMinSizeData(ScaleFactor2D factor)
        {
            _enableAutoScaleMinSizeData = Tuple.Create(Component.Panel1MinSize, Component.Panel2MinSize, factor);
            Component.Panel1MinSize = 0;
            Component.Panel2MinSize = 0;
        }
    }
}

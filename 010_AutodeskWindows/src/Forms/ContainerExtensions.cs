/*
 * Provides the public entry points for container auto-scaling. EnableDefaultAutoScale sets the
 * WinForms baseline dimensions and mode, and reports a factor of exactly 1 to the container's data
 * itself. OnScaleControl passes a relative factor to that data, which multiplies it into the
 * stored absolute factor and raises the pre-scale and post-scale events. AutoScaleCompleted
 * handlers are stored on the same data. All of this state lives in one static Collection keyed by
 * container. FormData adds a border style and minimum size workaround that it undoes at the start
 * of the first pass.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

using Size = System.Drawing.Size;
using SizeF = System.Drawing.SizeF;

namespace Autodesk.Windows.Forms
{
    public static class ContainerExtensions
    {
        [SuppressMessage("Design", "CA1031", Justification = "<Pending>")]
        [SuppressMessage("Design", "CA1062", Justification = "<Pending>")]
        public static void EnableDefaultAutoScale(this ContainerControl container, AutoScaleMode mode = AutoScaleMode.Dpi)
        {
            if (container == null)
                throw new ArgumentNullException(nameof(container));

            // For the most part .NET has guessed where DLUs are defined.
            switch (mode)
            {
                // These are the baselines WinForms divides the current font or DPI by; for
                // example, in Dpi mode at 144 DPI the factor is 144/96 = 1.5. Other modes leave
                // the dimensions unchanged.
                case AutoScaleMode.Font: container.AutoScaleDimensions = new SizeF(6F, 13F); break;
                case AutoScaleMode.Dpi: container.AutoScaleDimensions = new SizeF(96F, 96F); break;
            }

            container.AutoScaleMode = mode;

            // Read after the mode is assigned, so the factor reflects the new mode and baseline.
            SizeF factor = container.AutoScaleFactor();

            // Only a factor of exactly 1 is passed on here; this method reports no other factor.
            if (factor.Width == 1F && factor.Height == 1F)
                container.OnScaleControl(factor);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1031", Justification = "<Pending>")]
        private static SizeF AutoScaleFactor(this ContainerControl control)
        {
            // A null control gives a null switch value and falls through to the (1, 1) result.
            switch (control?.AutoScaleMode)
            {
                case AutoScaleMode.Inherit:
                    // Inherit walks up to the first ancestor ContainerControl whose mode is not
                    // Inherit and uses that ancestor's factor; if there is no such ancestor, the
                    // result is (1, 1).
                    for (Control parent = control.Parent; parent != null; parent = parent.Parent)
                    {
                        if (!(parent is ContainerControl ctnr))
                            continue;

                        if (ctnr.AutoScaleMode == AutoScaleMode.Inherit)
                            continue;

                        return ctnr.AutoScaleFactor();
                    }
                    break;
                case AutoScaleMode.Font:
                case AutoScaleMode.Dpi:
                    {
                        SizeF current = control.CurrentAutoScaleDimensions;
                        SizeF previous = control.AutoScaleDimensions;

                        // An unset baseline has no reference to divide by, so the result is 1.
                        // Otherwise, for example, current 120x120 over baseline 96x96 gives 1.25.
                        if (previous.IsEmpty)
                            break;

                        return new SizeF(current.Width / previous.Width, current.Height / previous.Height);
                    }
            }

            return new SizeF(1F, 1F);
        }

        public static ScaleFactor2D GetAbsoluteScaleFactor(this ContainerControl container)
        {
            if (container == null)
                throw new ArgumentNullException(nameof(container));

            // Reads without creating, so a container that never had data reports One.
            return Collection.GetData(container)?.AbsoluteFactor ?? ScaleFactor2D.One;
        }
        public static void AutoScaleCompletedRegister(this ContainerControl container, EventHandler handler)
        {
            if (container == null)
                throw new ArgumentNullException(nameof(container));

            if (handler == null)
                throw new ArgumentNullException(nameof(handler));

            // Data is created on demand, so a handler can be registered before any scaling has
            // happened.
            Collection.GetCreateData(container).AutoScaleCompleted += handler;
        }
        public static void AutoScaleCompletedUnregister(this ContainerControl container, EventHandler handler)
        {
            if (container == null)
                throw new ArgumentNullException(nameof(container));

            if (handler == null)
                throw new ArgumentNullException(nameof(handler));

            Collection.GetCreateData(container).AutoScaleCompleted -= handler;
        }

        [SuppressMessage("Design", "CA1062", Justification = "<Pending>")]
        public static void OnScaleControl(this ContainerControl container, SizeF factor)
        {
            if (container == null)
                throw new ArgumentNullException(nameof(container));

            // Zero or negative factors are rejected before they can be multiplied into the
            // absolute factor.
            if (factor.Width <= 0F || factor.Height <= 0F)
                throw new ArgumentOutOfRangeException(nameof(factor));

            Collection.GetCreateData(container).OnScaleControl(factor);
        }

        /// <summary>
        /// This one collection is shared by every container and serves as the parent collection for
        /// the per-control data collections.
        /// </summary>
        internal static ContainerExtensionDataCollection Collection { get; } = new ContainerExtensionDataCollection();
    }
    internal sealed class FormData : ContainerExtensionData
    {
        private Form Form => (Form)Component;

        /// <summary>
        /// The saved border style and minimum size are restored here, with the minimum size scaled
        /// by the new absolute factor; for example, 300x200 at 1.5 becomes 450x300. Clearing the
        /// tuple makes this happen once.
        /// </summary>
        protected override void OnPreContainerScale(ContainerScaleEventArgs e)
        {
            // https://github.com/dotnet/winforms/issues/10361
            // This is safe to be done using Post, but feels cleaner using Pre.
            if (_workaroundInitialSize != null)
            {
                Form.FormBorderStyle = _workaroundInitialSize.Item1;
                Form.MinimumSize = e.AbsoluteFactor.Scale(_workaroundInitialSize.Item2, ScaleFactorAction.Scale, ScaleFactorRounding.RoundAwayFromZero);
                _workaroundInitialSize = null;
            }

            base.OnPreContainerScale(e);
        }

        private Tuple<FormBorderStyle, Size> _workaroundInitialSize;
        /// <summary>
        /// Saves the border style and minimum size, then removes both until the next pre-scale
        /// restores them. A second call before that restore returns early, so the temporary values
        /// never overwrite the saved ones.
        /// </summary>
        public void WorkaroundInitialSize()
        {
            if (_workaroundInitialSize != null)
                return;

            _workaroundInitialSize = Tuple.Create(Form.FormBorderStyle, Form.MinimumSize);
            Form.MinimumSize = Size.Empty;
            Form.FormBorderStyle = FormBorderStyle.None;
        }
    }
}

/*
 * Resizes a button's bitmap image so it follows its container's auto-scaling. EnableAutoScaleImage
 * gets or creates per-button data that is linked to the container's data. That data scales the
 * image once by the container's absolute factor when no scaling pass is running. After that, it
 * scales by each pass's relative factor when the container raises its post-scale event. Each
 * resize puts a new bitmap in Image and disposes the old one.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class ButtonBaseExtensions
    {
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1031", Justification = "<Pending>")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1062", Justification = "<Pending>")]
        public static void EnableAutoScaleImage(this ButtonBase buttonBase, ContainerControl container)
        {
            if (buttonBase == null)
                throw new ArgumentNullException(nameof(buttonBase));

            if (container == null)
                throw new ArgumentNullException(nameof(container));

            _collection.GetCreateData(buttonBase, container).EnableAutoScaleImage();
        }

        private sealed class Data : ControlExtensionDataPost<ButtonBase>
        {
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1031", Justification = "<Pending>")]
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1062", Justification = "<Pending>")]
            protected internal override void Detach(ButtonBase component)
            {
                // Clearing the flag before the base detach means a button that is attached again
                // must be enabled again before its image scales.
                _enableAutoScaleImage = false;
                base.Detach(component);
            }

            private Boolean _enableAutoScaleImage;
            public void EnableAutoScaleImage()
            {
                // A repeated call returns here, so the catch-up scale by the absolute factor is
                // applied only once.
                if (_enableAutoScaleImage)
                    return;

                _enableAutoScaleImage = true;

                // During a running pass, scaling is left to OnParentPostContainerScale. Otherwise
                // the image catches up with scaling already done, for example a factor of 1.5
                // after 96 to 144 DPI.
                if (!ParentData.ContainerScaling)
                    ScaleImage(ParentData.AbsoluteFactor);
            }
            [SuppressMessage("Design", "CA1031", Justification = "<Pending>")]
            protected override void OnParentPostContainerScale(Object sender, ContainerScaleEventArgs e)
            {
                // The relative factor is used because earlier passes already resized the image;
                // for example, a pass from 144 to 192 DPI applies 192/144 ≈ 1.333.
                if (_enableAutoScaleImage)
                    ScaleImage(e.RelativeFactor);
            }
            [System.Diagnostics.CodeAnalysis.SuppressMessage("Design", "CA1062", Justification = "<Pending>")]
            private void ScaleImage(ScaleFactor2D factor)
            {
                if (factor == ScaleFactor2D.One)
                    return;

                // Only Bitmap images are resized; a null Image or any other Image type is left as
                // it is.
                if (!(Component.Image is System.Drawing.Bitmap image))
                    return;

                // Each side is scaled with rounding away from zero and then limited by MakeSafe
                // with bounds 1 and 32767; for example, 15 pixels at 1.25 is 18.75, which becomes
                // 19.
                Component.Image = new System.Drawing.Bitmap(image, factor.Scale(image.Size, ScaleFactorAction.Scale, ScaleFactorRounding.RoundAwayFromZero).MakeSafe(1, 32767));
                // The old bitmap is disposed only after Image already refers to the new one.
                image.Dispose();
            }
        }

        private static readonly ControlExtensionDataCollection<ButtonBase, Data> _collection = new ControlExtensionDataCollection<ButtonBase, Data>();
    }
}

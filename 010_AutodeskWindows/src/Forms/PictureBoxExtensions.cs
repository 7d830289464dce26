/*
 * Scales a PictureBox's Image by a container's scale factor, using the same registration pattern
 * as the other control extensions here. A Data object applies the absolute factor once if the
 * container is not scaling, then each relative factor after a container scale.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class PictureBoxExtensions
    {
        /// <summary>
        /// 設定 PictureBox 自動縮放影像功能 (縮放後會自動定義為與 DPI 相關)
        /// </summary>
        public static void EnableAutoScaleImage
            (this PictureBox pictureBox, ContainerControl container)
        {
            if (pictureBox is null)
                throw new ArgumentNullException(nameof(pictureBox));

            if (container is null)
                throw new ArgumentNullException(nameof(container));

            // 取得擴充資料並啟用自動縮放影像功能
            _collection
                .GetCreateData(pictureBox, container)
                .EnableAutoScaleImage();
        }

        private static readonly ControlExtensionDataCollection
            <PictureBox, Data>
            _collection =
                new ControlExtensionDataCollection<PictureBox, Data>();

        /// <summary>
        /// 實作 PictureBox 擴充資料功能
        /// </summary>
        private sealed class Data
            : ControlExtensionDataPost<PictureBox>
        {
            private bool _enableAutoScaleImage;

            protected internal override void Detach(PictureBox component)
            {
                // Clearing the flag means EnableAutoScaleImage must be called again after
                // re-attaching.
                _enableAutoScaleImage = false;
                base.Detach(component);
            }

            public void EnableAutoScaleImage()
            {
                if (_enableAutoScaleImage)
                    return;

                // 如果只有 PictureBox 沒有縮放控制項
                _enableAutoScaleImage = true;
                if (!ParentData.ContainerScaling)
                    ScaleImage(ParentData.AbsoluteFactor);
            }

            protected override void OnParentPostContainerScale
                (object? sender, ContainerScaleEventArgs e)
            {
                // 其他縮放後縮放內容
                if (_enableAutoScaleImage)
                    ScaleImage(e.RelativeFactor);
            }

            // 縮放影像
            void ScaleImage(ScaleFactor2D factor)
            {
                // A factor of One keeps the existing bitmap and allocates nothing.
                if (factor == ScaleFactor2D.One)
                    return;

                // A null image or a non-Bitmap image, such as a metafile, is skipped.
                if (Component.Image is not Bitmap bitmap)
                    return;

                // The replacement is resampled with each side at least 1 pixel, and the old bitmap
                // is disposed only after the control holds the new one. For example, 32x32 at 1.5
                // becomes 48x48.
                Component.Image = new Bitmap(bitmap,
                    factor.Scale(bitmap.Size).MakeSafe(1));
                bitmap.Dispose();
            }
        }
    }
}

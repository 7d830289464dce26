/*
 * Scales a Label's Image by a container's scale factor. EnableAutoScaleImage registers a Data
 * object that scales once with the absolute factor when the container is not already scaling.
 * Afterwards it scales with the relative factor of each post-scale event.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class LabelExtensions
    {
        /// <summary>
        /// 設定 Label 自動縮放影像功能 (縮放後會自動定義為與 DPI 相關)
        /// </summary>
        public static void EnableAutoScaleImage
            (this Label label, ContainerControl container)
        {
            if (label is null)
                throw new ArgumentNullException(nameof(label));

            if (container is null)
                throw new ArgumentNullException(nameof(container));

            // 取得擴充資料並啟用自動縮放影像功能
            _collection
                .GetCreateData(label, container)
                .EnableAutoScaleImage();
        }

        private static readonly ControlExtensionDataCollection
            <Label, Data>
            _collection =
                new ControlExtensionDataCollection<Label, Data>();

        /// <summary>
        /// 實作 Label 擴充資料功能
        /// </summary>
        private sealed class Data
            : ControlExtensionDataPost<Label>
        {
            private bool _enableAutoScaleImage;

            protected internal override void Detach(Label component)
            {
                // Clearing the flag means the label must be enabled again after it is re-attached.
                _enableAutoScaleImage = false;
                base.Detach(component);
            }

            public void EnableAutoScaleImage()
            {
                if (_enableAutoScaleImage)
                    return;

                // 如果只有 Label 沒有縮放控制項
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
                if (factor == ScaleFactor2D.One)
                    return;

                // Only Bitmap images are scaled; a null image or another Image type is left as is.
                if (Component.Image is not Bitmap bitmap)
                    return;

                // The label gets a new bitmap resampled to the scaled size, at least 1 pixel per
                // side, and the old one is disposed afterward. For example, 16x16 at 1.25 becomes
                // 20x20.
                Component.Image = new Bitmap(bitmap,
                    factor.Scale(bitmap.Size).MakeSafe(1));
                bitmap.Dispose();
            }
        }
    }
}

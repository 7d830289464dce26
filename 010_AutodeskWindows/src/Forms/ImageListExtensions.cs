/*
 * Scales an ImageList's image size and stored images by a container's scale factor.
 * EnableAutoScale registers a Data object that scales once with the absolute factor and then with
 * each relative factor from the pre-scale event. Scale applies a factor once directly. Because
 * setting ImageSize empties the list, existing images and their key names are saved and added
 * back.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class ImageListExtensions
    {
        /// <summary>
        /// 設定 ImageList 自動縮放功能 (縮放後會自動定義為與 DPI 相關)
        /// </summary>
        public static void EnableAutoScale
            (this ImageList imageList, ContainerControl container)
        {
            if (imageList is null)
                throw new ArgumentNullException(nameof(imageList));

            if (container is null)
                throw new ArgumentNullException(nameof(container));

            // 取得擴充資料並啟用自動縮放功能
            _collection
                .GetCreateData(imageList, container)
                .EnableAutoScale();
        }

        /// <summary>
        /// 新增影像帶並進行縮放
        /// </summary>
        public static void AddStripScaled
            (this ImageList imageList, Image imageStrip, int singleImageWidth)
        {
            if (imageList is null)
                throw new ArgumentNullException(nameof(imageList));

            if (imageStrip is null)
                throw new ArgumentNullException(nameof(imageStrip));

            if (singleImageWidth < 1)
                throw new ArgumentOutOfRangeException(nameof(singleImageWidth));

            // Integer division drops any leftover pixels, so an 85-pixel strip with 16-pixel
            // images holds 5 images. With ImageSize 24x24 the strip is resampled to 120x24, so
            // each slice comes out at the list's size.
            int imagesCount = imageStrip.Width / singleImageWidth;
            Size scaleSize = imageList.ImageSize;
            scaleSize.Width *= imagesCount;
            // The resampled strip is passed to AddStrip and is not disposed here.
            imageList.Images.AddStrip(new Bitmap(imageStrip, scaleSize));
        }

        /// <summary>
        /// 縮放影像清單中的所有影像
        /// </summary>
        public static void Scale
            (this ImageList imageList, ScaleFactor2D factor)
        {
            if (imageList is null)
                throw new ArgumentNullException(nameof(imageList));

            // 縮放化影像清單中的所有影像
            Data.Scale(imageList, factor);
        }

        private static readonly ControlExtensionDataCollection
            <ImageList, Data>
            _collection =
                new ControlExtensionDataCollection<ImageList, Data>();

        /// <summary>
        /// 實作控制項擴充資料功能
        /// <br />
        /// 因為影像清單在容器縮放事件處理站之後執行，
        /// 必須「搶先」在容器縮放事件處理時，縮放已經具備的影像
        /// </summary>
        private sealed class Data
            : ControlExtensionDataPre<ImageList>
        {
            private bool _enableAutoScale;

            protected internal override void Detach(ImageList component)
            {
                _enableAutoScale = false;
                base.Detach(component);
            }

            public void EnableAutoScale()
            {
                if (_enableAutoScale)
                    return;

                _enableAutoScale = true;
                // Unlike the post-scale classes, this scales at once with the absolute factor,
                // without checking whether the container is scaling.
                Scale(ParentData.AbsoluteFactor);
            }

            protected override void OnParentPreContainerScale
                (object? sender, ContainerScaleEventArgs e)
            {
                if (_enableAutoScale)
                    Scale(e.RelativeFactor);
            }

            void Scale(ScaleFactor2D factor)
                => Scale(Component, factor);

            public static void Scale
                (ImageList imageList, ScaleFactor2D factor)
            {
                // A factor of One leaves the list untouched, images included.
                if (factor == ScaleFactor2D.One)
                    return;

                // ImageSize is clamped to 1..256, the range ImageList accepts. For example, 16x16
                // at 1.5 becomes 24x24, while a side of 200 at 1.5 is capped at 256.
                Size scaleSize = factor.Scale(imageList.ImageSize)
                    .MakeSafe(1, 256);
                if (imageList.Images.Count > 0)
                {
                    // 儲存所有影像
                    Image[] images =
                        imageList.Images.Cast<Image>().Select(i => i)
                            .ToArray();

                    // 建立含索引與名稱的內容 (索引可能是負值)
                    (string, int)[] pairs =
                        imageList.Images.Keys.Cast<string>()
                            .Select(k => (k,
                                index: imageList.Images.IndexOfKey(k)))
                            .Where(d => d.index >= 0)
                            .Select(d => (d.k, d.index))
                                .ToArray();

                    // Setting ImageSize empties the collection. Images are added back in their old
                    // order, so each saved index points at the same image again for SetKeyName.
                    imageList.ImageSize = scaleSize;
                    foreach (Image image in images)
                    {
                        // Add resamples the image to the new ImageSize, and the image read out
                        // earlier is disposed after it has been added.
                        imageList.Images.Add(image);
                        image.Dispose();
                    }
                    foreach ((string key, int index) in pairs)
                        imageList.Images.SetKeyName(index, key);
                }
                else
                {
                    imageList.ImageSize = scaleSize;
                }
            }
        }
    }
}

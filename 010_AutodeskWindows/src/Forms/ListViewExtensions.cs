/*
 * Scales the widths of a ListView's column headers by the horizontal part of a container's scale
 * factor. EnableAutoScaleColumnHeader registers a Data object that applies the absolute factor
 * once when the container is not already scaling. After that it applies the relative factor of
 * each post-scale event.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class ListViewExtensions
    {
        /// <summary>
        /// 設定 ListView 自動縮放欄位標題功能 (縮放後會自動定義為與 DPI 相關)
        /// </summary>
        public static void EnableAutoScaleColumnHeader
            (this ListView listView, ContainerControl container)
        {
            if (listView is null)
                throw new ArgumentNullException(nameof(listView));

            if (container is null)
                throw new ArgumentNullException(nameof(container));

            // 取得擴充資料並啟用自動縮放欄位標題功能
            _collection
                .GetCreateData(listView, container)
                .EnableAutoScaleColumnHeader();
        }

        private static readonly ControlExtensionDataCollection
            <ListView, Data> _collection =
                new ControlExtensionDataCollection<ListView, Data>();

        /// <summary>
        /// 實作 ListView 擴充資料功能
        /// </summary>
        private sealed class Data
            : ControlExtensionDataPost<ListView>
        {
            /// <summary>
            /// _enableAutoScaleImage records whether header scaling is on; Detach clears it.
            /// </summary>
            private bool _enableAutoScaleImage;

            protected internal override void Detach(ListView component)
            {
                _enableAutoScaleImage = false;
                base.Detach(component);
            }

            public void EnableAutoScaleColumnHeader()
            {
                if (_enableAutoScaleImage)
                    return;

                // 如果只有 ListView 沒有縮放控制項
                _enableAutoScaleImage = true;
                // When the container is scaling, the post-scale event does the work instead.
                if (!ParentData.ContainerScaling)
                    ScaleColumnHeader(ParentData.AbsoluteFactor);
            }

            protected override void OnParentPostContainerScale
                (object? sender, ContainerScaleEventArgs e)
            {
                // 其他縮放後縮放內容
                if (_enableAutoScaleImage)
                    ScaleColumnHeader(e.RelativeFactor);
            }

            // 縮放欄位標題
            void ScaleColumnHeader(ScaleFactor2D factor)
            {
                // Only X is used, so a factor whose X is One changes nothing even if Y differs.
                if (factor.X == ScaleFactor.One)
                    return;

                // Each width is multiplied by the factor, so a 120-pixel column at 1.5 becomes
                // 180.
                foreach (ColumnHeader header in Component.Columns)
                    header.Width *= factor.X;
            }
        }
    }
}

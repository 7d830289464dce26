/*
 * Scales DataGridView column widths by a container's scale factor. EnableAutoScaleColumnWidth
 * registers a Data object for the grid and container in a static collection. Data then rescales
 * the columns with the relative factor each time the parent reports a finished container scale.
 * The ScaleColumnWidth overloads apply the container's absolute factor once, with no registration.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Autodesk.Windows.Forms
{
    public static class DataGridViewExtensions
    {
        /// <summary>
        /// Repeated calls change nothing further, because Data returns early once its flag is set.
        /// </summary>
        public static void EnableAutoScaleColumnWidth
            (this DataGridView dataGridView, ContainerControl container)
        {
            if (dataGridView is null)
                throw new ArgumentNullException(nameof(dataGridView));

            if (container is null)
                throw new ArgumentNullException(nameof(container));

            // 取得擴充資料並啟用自動調整欄位寬度功能
            _collection
                .GetCreateData(dataGridView, container)
                .EnableAutoScaleColumnWidth();
        }

        public static void ScaleColumnWidth
            (this DataGridView dataGridView, ContainerControl container)
        {
            if (dataGridView is null)
                throw new ArgumentNullException(nameof(dataGridView));

            if (container is null)
                throw new ArgumentNullException(nameof(container));

            // Each call multiplies the current widths again. Calling twice with an absolute factor
            // of 1.5 therefore leaves widths at 2.25 times their size.
            Data.ScaleColumnWidth(
                container.GetAbsoluteScaleFactor(), dataGridView.Columns);
        }

        public static void ScaleColumnWidth
            (this DataGridViewColumn dataGridViewColumn, ContainerControl container)
        {
            if (dataGridViewColumn is null)
                throw new ArgumentNullException(nameof(dataGridViewColumn));

            if (container is null)
                throw new ArgumentNullException(nameof(container));

            Data.ScaleColumnWidth(container.GetAbsoluteScaleFactor(),
                new DataGridViewColumn[] { dataGridViewColumn });
        }

        private static readonly ControlExtensionDataCollection
            <DataGridView, Data>
            _collection =
                new ControlExtensionDataCollection<DataGridView, Data>();

        /// <summary>
        /// 實作控制項擴充資料功能，
        /// 對應到指定縮放區域或啟用自動調整欄位寬度屬性時
        /// </summary>
        private sealed class Data
            : ControlExtensionDataPost<DataGridView>
        {
            /// <summary>
            /// 設定是否啟用自動調整欄位寬度屬性
            /// </summary>
            private bool _enableAutoScaleColumnWidth;

            /// <summary>
            /// Clearing the flag means a grid that is attached again needs
            /// EnableAutoScaleColumnWidth once more.
            /// </summary>
            protected internal override void Detach(DataGridView component)
            {
                // 表格控制項移除時
                _enableAutoScaleColumnWidth = false;
                base.Detach(component);
            }

            /// <summary>
            /// 啟用自動調整欄位寬度功能
            /// </summary>
            public void EnableAutoScaleColumnWidth()
            {
                if (_enableAutoScaleColumnWidth)
                    return;

                // 如果只有 DataGridView 沒有縮放控制項
                _enableAutoScaleColumnWidth = true;
                // While ParentData reports ContainerScaling, no width is changed here; the
                // post-scale event applies the relative factor instead.
                if (!ParentData.ContainerScaling)
                    ScaleColumnWidth(ParentData.AbsoluteFactor,
                        Component.Columns);
            }

            /// <summary>
            /// The relative factor is used because the widths already carry the earlier scaling.
            /// </summary>
            protected override void OnParentPostContainerScale
                (object? sender, ContainerScaleEventArgs e)
            {
                // 其他縮放後調整欄位寬度
                if (_enableAutoScaleColumnWidth)
                    ScaleColumnWidth(e.RelativeFactor,
                        Component.Columns);
            }

            /// <summary>
            /// 調整 DataGridView 欄位寬度
            /// </summary>
            public static void ScaleColumnWidth
                (ScaleFactor2D factor, System.Collections.IEnumerable columns)
            {
                // Only the horizontal component is used for column widths.
                ScaleFactor width = factor.X;
                if (width == ScaleFactor.One)
                    return;

                // The order keeps the width from being set below the minimum. Growing widens first
                // and then raises the minimum, while shrinking lowers the minimum first. For
                // example, width 100 and minimum 40 at 0.5 become minimum 20, then width 50.
                if (width > 1)
                {
                    foreach (DataGridViewColumn gridViewColumn in columns)
                    {
                        DataGridViewAutoSizeColumnMode mode =
                            gridViewColumn.InheritedAutoSizeMode;
                        // Only columns without an automatic size mode get a new width; the grid
                        // sizes the others itself.
                        if ((mode == DataGridViewAutoSizeColumnMode.NotSet)
                            || (mode == DataGridViewAutoSizeColumnMode.None))
                            gridViewColumn.Width *= width;
                        // MakeSafe(2) clamps to 2..32767, since the grid does not accept a minimum
                        // column width below 2.
                        gridViewColumn.MinimumWidth =
                            width.Scale(gridViewColumn.MinimumWidth)
                                .MakeSafe(2);
                    }
                }
                else
                {
                    foreach (DataGridViewColumn gridViewColumn in columns)
                    {
                        gridViewColumn.MinimumWidth =
                            width.Scale(gridViewColumn.MinimumWidth)
                                .MakeSafe(2);

                        DataGridViewAutoSizeColumnMode mode =
                            gridViewColumn.InheritedAutoSizeMode;
                        if ((mode == DataGridViewAutoSizeColumnMode.NotSet)
                            || (mode == DataGridViewAutoSizeColumnMode.None))
                            gridViewColumn.Width *= width;
                    }
                }
            }
        }
    }
}

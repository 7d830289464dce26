/*
 * Locks a bitmap's pixels on construction and unlocks them on Dispose, so a using block bounds the
 * lock. The properties forward to the locked BitmapData.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;

namespace Autodesk.Windows.Forms
{
    using Drawing = global::System.Drawing;

    public sealed class BitmapDataDisposable : IDisposable
    {
        private Drawing.Bitmap? _bitmap;
        private Drawing.Imaging.BitmapData? _data;

        internal BitmapDataDisposable
            (Drawing.Bitmap bitmap, Drawing.Rectangle rect,
            Drawing.Imaging.ImageLockMode flags, Drawing.Imaging.PixelFormat format)
        {
            _bitmap = bitmap;
            // If LockBits throws, construction fails and there is nothing to unlock.
            _data = _bitmap.LockBits(rect, flags, format);
        }

        /// <summary>
        /// 影像高度
        /// </summary>
        public int Height
            => _data!.Height;

        /// <summary>
        /// 影像格式
        /// </summary>
        public PixelFormat PixelFormat
            => _data!.PixelFormat;

        /// <summary>
        /// 第一個掃描行的位置
        /// </summary>
        public nint Scan0
            => _data!.Scan0;

        /// <summary>
        /// 每個掃描行的位元組數
        /// </summary>
        public int Stride
            => _data!.Stride;

        /// <summary>
        /// 影像寬度
        /// </summary>
        public int Width
            => _data!.Width;

        public void Dispose()
        {
            if (_bitmap is null)
                return;
            // Dispose unlocks once and clears both fields, so a second call returns early. Reading
            // a property after disposal hits the null-forgiven _data and throws
            // NullReferenceException.
            _bitmap.UnlockBits(_data!);
            _bitmap = null;
            _data = null;
        }
    }
}

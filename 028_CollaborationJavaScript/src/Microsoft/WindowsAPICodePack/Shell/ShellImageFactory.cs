/*
 * An IntPtr extension that copies unmanaged memory into a structure, plus preset square sizes for
 * shell icons and thumbnails.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows;

namespace Microsoft.WindowsAPICodePack.Shell
{
    static class IntPtrExtensions
    {
        public static T MarshalAs<T>(this IntPtr ptr)
        {
            // Marshal.PtrToStructure builds a new T from the memory at ptr, so ptr must point at
            // data laid out as T.
            return (T) Marshal.PtrToStructure(ptr, typeof (T));
        }
    }

    /// <summary>
    /// Icon sizes in pixels: Maximum equals ExtraLarge at 256.
    /// </summary>
    public static class DefaultIconSize
    {
        public static readonly Size Small = new Size(16, 16);
        public static readonly Size Medium = new Size(32, 32);
        public static readonly Size Large = new Size(48, 48);
        public static readonly Size ExtraLarge = new Size(256, 256);
        public static readonly Size Maximum = new Size(256, 256);
    }

    /// <summary>
    /// Thumbnail sizes run larger than icons, with Maximum equal to ExtraLarge at 1024.
    /// </summary>
    public static class DefaultThumbnailSize
    {
        public static readonly Size Small = new Size(32, 32);
        public static readonly Size Medium = new Size(96, 96);
        public static readonly Size Large = new Size(256, 256);
        public static readonly Size ExtraLarge = new Size(1024, 1024);
        public static readonly Size Maximum = new Size(1024, 1024);
    }
}

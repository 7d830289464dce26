/*
 * Holds the AutoCAD database DLL name and a thin GDI interop class with raster-operation codes and
 * the BitBlt, CreateDC and DeleteDC imports. A caller gets a device context from CreateDC and
 * copies pixel blocks between contexts with BitBlt, passing one of the codes as dwRop. It then
 * releases the context with DeleteDC.
 */
using System;
using System.Runtime.InteropServices;

namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        public const string DllName_AcDb = "acdb25.dll";
    }
}

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    internal sealed class WinGDI
    {
        /// <summary>
        /// Each constant is meant to be passed as the dwRop argument of BitBlt.
        /// </summary>
        public const int SRCCOPY = 0x00CC0020;
        public const int SRCERASE = 0x00440328;
        public const int SRCINVERT = 0x00660046;
        public const int DSTINVERT = 0x00550009;
        public const int SRCAND = 0x008800C6;
        public const int SRCPAINT = 0x00EE0086;

        [DllImport("gdi32.dll", EntryPoint = "BitBlt")]
        public static extern bool BitBlt(IntPtr hdcDest, int nXDest, int nYDest, int nWidth, int nHeight, IntPtr hdcSrc, int nXSrc, int nYSrc, int dwRop);
        /// <summary>
        /// Each non-zero context returned here must later be released through DeleteDC.
        /// </summary>
        [DllImport("gdi32.dll", EntryPoint = "CreateDC")]
        public static extern IntPtr CreateDC(string driverName, string deviceName, string output, IntPtr lpInitData);
        [DllImport("gdi32.dll", EntryPoint = "DeleteDC")]
        public static extern bool DeleteDC(IntPtr dc);
    }
}

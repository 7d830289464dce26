// Stand-in for the Windows shell's native calls (Windows API Code Pack): there is no Windows shell here,
// so no shell item is made from a path and no thumbnail is drawn.
using System;

namespace Microsoft.WindowsAPICodePack.Shell
{
    public static class ShellNativeMethods
    {
        [Flags]
        public enum ShellFileGetAttributesOptions : uint
        {
            FileSystem = 0x40000000,
            Folder = 0x20000000,
        }

        /// <summary>E_NOTIMPL: no shell item can be made without the Windows shell.</summary>
        public static int SHCreateItemFromParsingName(string path, IntPtr pbc, ref Guid riid, out IShellItem2 shellItem)
        {
            shellItem = null;
            return unchecked((int)0x80004001);
        }
    }
}

// Stand-in for the Windows shell's thumbnail of an item (Windows API Code Pack); the shell draws
// thumbnails, and there is none here.
using System;
using System.Drawing;

namespace Microsoft.WindowsAPICodePack.Shell
{
    public class ShellThumbnail
    {
        public ShellThumbnail(IShellItem2 shellItem)
        {
        }

        public Bitmap Bitmap => throw new PlatformNotSupportedException("no Windows shell");
    }
}

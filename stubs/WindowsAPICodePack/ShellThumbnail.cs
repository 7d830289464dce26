// Stand-in for the Windows shell's thumbnail of an item (Windows API Code Pack). The shell draws a
// file's thumbnail from its art, and there is none here: the thumbnail is a blank (transparent)
// placeholder of the shell's medium thumbnail size, 96 by 96, since the callers ask no size.
using System.Drawing;

namespace Microsoft.WindowsAPICodePack.Shell
{
    public class ShellThumbnail
    {
        public ShellThumbnail(IShellItem2 shellItem)
        {
        }

        public Bitmap Bitmap => new Bitmap(96, 96);
    }
}

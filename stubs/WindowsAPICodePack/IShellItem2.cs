// Stand-in for the Windows shell's item interface (Windows API Code Pack); nothing makes one here.
namespace Microsoft.WindowsAPICodePack.Shell
{
    public interface IShellItem2
    {
        void GetAttributes(ShellNativeMethods.ShellFileGetAttributesOptions mask, out ShellNativeMethods.ShellFileGetAttributesOptions attributes);
    }
}

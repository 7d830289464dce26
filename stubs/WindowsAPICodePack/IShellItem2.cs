// Stand-in for the Windows shell's item interface (Windows API Code Pack): a COM interface, made by
// ShellNativeMethods.SHCreateItemFromParsingName, of which the callers use GetAttributes only.
using System.Runtime.InteropServices;

namespace Microsoft.WindowsAPICodePack.Shell
{
    [ComImport, Guid("7E9FB0D3-919F-4307-AB2E-9B1860310C93"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IShellItem2
    {
        void GetAttributes(ShellNativeMethods.ShellFileGetAttributesOptions mask, out ShellNativeMethods.ShellFileGetAttributesOptions attributes);
    }
}

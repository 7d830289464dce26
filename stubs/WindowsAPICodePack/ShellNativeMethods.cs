// Stand-in for the Windows shell's native calls (Windows API Code Pack): a shell item is made from
// the path of a file or folder that is there (with '\' or '/' between names) as a COM object of the
// IShellItem2 interface (a native object with its own vtable: IUnknown and GetAttributes), so that
// the callers release it as the shell's. A path that names nothing fails as the shell's call does.
using System;
using System.IO;
using System.Runtime.InteropServices;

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

        private const int S_OK = 0;
        private const int E_NOINTERFACE = unchecked((int)0x80004002);
        private const int HRESULT_FILE_NOT_FOUND = unchecked((int)0x80070002);
        private static readonly Guid IID_IUnknown = new Guid("00000000-0000-0000-C000-000000000046");

        // The native item: its vtable, its reference count and its attributes (offsets 8 and 12).
        private delegate int QueryInterfaceFn(IntPtr self, ref Guid iid, out IntPtr item);
        private delegate uint RefFn(IntPtr self);
        private delegate int GetAttributesFn(IntPtr self, uint mask, out uint attributes);

        private static readonly QueryInterfaceFn queryInterface = QueryInterface;
        private static readonly RefFn addRef = self => Count(self, 1);
        private static readonly RefFn release = self => Count(self, -1);
        private static readonly GetAttributesFn getAttributes = GetAttributes;
        private static readonly IntPtr vtable = VTable(queryInterface, addRef, release, getAttributes);

        private static IntPtr VTable(params Delegate[] methods)
        {
            IntPtr table = Marshal.AllocHGlobal(methods.Length * IntPtr.Size);
            for (int i = 0; i < methods.Length; i++)
                Marshal.WriteIntPtr(table, i * IntPtr.Size, Marshal.GetFunctionPointerForDelegate(methods[i]));
            return table;
        }

        private static int QueryInterface(IntPtr self, ref Guid iid, out IntPtr item)
        {
            bool known = iid == IID_IUnknown || iid == typeof(IShellItem2).GUID;
            item = known ? self : IntPtr.Zero;
            if (known)
                Count(self, 1);
            return known ? S_OK : E_NOINTERFACE;
        }

        private static uint Count(IntPtr self, int change)
        {
            int count = Marshal.ReadInt32(self, 8) + change;
            Marshal.WriteInt32(self, 8, count);
            if (count == 0)
                Marshal.FreeHGlobal(self);
            return (uint)count;
        }

        private static int GetAttributes(IntPtr self, uint mask, out uint attributes)
        {
            attributes = mask & (uint)Marshal.ReadInt32(self, 12);
            return S_OK;
        }

        public static int SHCreateItemFromParsingName(string path, IntPtr pbc, ref Guid riid, out IShellItem2 shellItem)
        {
            shellItem = null;
            path = path?.Replace('\\', Path.DirectorySeparatorChar);
            bool folder = Directory.Exists(path);
            if (!folder && !File.Exists(path))
                return HRESULT_FILE_NOT_FOUND;
            if (riid != typeof(IShellItem2).GUID && riid != IID_IUnknown)
                return E_NOINTERFACE;
            IntPtr item = Marshal.AllocHGlobal(16);
            Marshal.WriteIntPtr(item, vtable);
            Marshal.WriteInt32(item, 8, 1);
            Marshal.WriteInt32(item, 12, (int)(ShellFileGetAttributesOptions.FileSystem | (folder ? ShellFileGetAttributesOptions.Folder : 0)));
            shellItem = (IShellItem2)Marshal.GetObjectForIUnknown(item);
            Marshal.Release(item);
            return S_OK;
        }
    }
}

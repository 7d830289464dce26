/*
 * Declares managed views of two Windows Script Host COM interfaces, identified by their GUIDs, so
 * the shell object and the shortcut objects it creates can be called through COM interop. The
 * order of members matters, because calls bind by position in the interface's vtable; reordering
 * or inserting members would call the wrong slot.
 */
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    [ComImport]
    [Guid("F935DC21-1CF0-11D0-ADB9-00C04FD58A0B")]
    public interface IWshShell
    {
        object SpecialFolders { get; }
        object Environment(object Type);
        int Run(string Command, ref object WindowStyle, ref object WaitOnReturn);
        int Popup(string Text, ref object SecondsToWait, ref object Title, ref object Type);
        /// <summary>
        /// The created shortcut comes back as an IDispatch pointer rather than as a typed
        /// interface.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object CreateShortcut(string PathLink);
        string ExpandEnvironmentStrings(string Src);
        object RegRead(string Name);
        void RegWrite(string Name, ref object Value, ref object Type);
        void RegDelete(string Name);
    }

    [ComImport]
    [Guid("F935DC23-1CF0-11D0-ADB9-00C04FD58A0B")]
    public interface IWshShortcut
    {
        string FullName { get; }
        string Arguments { get; set; }
        string Description { get; set; }
        string Hotkey { get; set; }
        string IconLocation { get; set; }
        /// <summary>
        /// RelativePath is write-only in this declaration.
        /// </summary>
        string RelativePath { set; }
        string TargetPath { get; set; }
        int WindowStyle { get; set; }
        string WorkingDirectory { get; set; }
        void Load(string PathLink);
        void Save();
    }
}

// Stand-in for the CAD system's action recorder module: a change of a macro or of the collection of macros.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class MacroProxyModifiedEventArgs : System.EventArgs
    {
        public enum EventId
        {
            Added,
            Deleted,
            Renamed,
            Opened,
            CollectionModified,
            eRemoved,
            macroDataChanged,
            macroFileUnloaded,
            macroNameChanged,
            macroFileSaved,
            MacroDeleted,
            MacroRenamed,
            MacroProxyAttached,
            MacroMRUListCleared,
        }

        public MacroProxyModifiedEventArgs(MacroProxy proxy, EventId id)
        {
            Proxy = proxy;
            Id = id;
        }

        public MacroProxy Proxy { get; }

        /// <summary>The name before a rename.</summary>
        public string OriginalMacroName { get; set; }

        public EventId Id { get; }
    }
}

// Stand-in for the CAD system's action recorder module: a change of the list of recently played macros.
namespace Autodesk.AutoCAD.MacroRecorder
{
    public class MacroMRUListEventArgs : System.EventArgs
    {
        public enum EventId
        {
            ActionAdded,
            ActionRemoved,
            ActionActivated,
        }

        internal MacroMRUListEventArgs(string macroName, EventId id)
        {
            MacroName = macroName;
            Id = id;
        }

        public string MacroName { get; }

        public EventId Id { get; }
    }
}

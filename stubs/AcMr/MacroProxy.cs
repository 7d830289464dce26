// Stand-in for the CAD system's action recorder module: a macro of the collection: its name, file and state; the macro itself is
// read from its file when first asked for.
using System.IO;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public class MacroProxy
    {
        private readonly MacroManager manager;
        private IMacroNode macro;

        public enum StatusFlag
        {
            Idle,
            Running,
            Executing,
        }

        internal MacroProxy(MacroManager manager, string name, IMacroNode macro)
        {
            this.manager = manager;
            Name = name;
            this.macro = macro;
        }

        public string Name { get; set; }

        public string PathName => MacroManager.GetDefaultSavePath(Name);

        public bool ReadOnly => File.Exists(PathName) && new FileInfo(PathName).IsReadOnly;

        public StatusFlag Status { get; internal set; }

        public IMacroNode Macro
        {
            get
            {
                if (macro == null && File.Exists(PathName))
                    macro = MacroFile.Read(PathName, Name);
                return macro;
            }
        }

        /// <summary>The name's worth for this macro: its own name is valid.</summary>
        public MacroNameStatus ValidateMacroName(string name)
        {
            MacroNameStatus status = manager.ValidateMacroName(name);
            return status == MacroNameStatus.Reserved && manager.GetProxy(name) == this ? MacroNameStatus.Valid : status;
        }
    }
}

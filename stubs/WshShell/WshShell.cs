// Stand-in for Windows Script Host's shell object (COM class WshShell), compiled into part 011 beside the
// interfaces it implements. It makes shortcuts only; a shortcut file here is plain text, one
// "Property=value" line each (TargetPath, Arguments, Description, Hotkey, IconLocation, WorkingDirectory,
// WindowStyle). The shell's other members are not used by the project.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace IWshRuntimeLibrary
{
    public class WshShell : IWshShell
    {
        /// <summary>The shortcut at the path: the one saved there, or a new one with no target.</summary>
        public object CreateShortcut(string PathLink)
        {
            var link = new WshShortcut(PathLink);
            if (File.Exists(PathLink))
                link.Load(PathLink);
            return link;
        }

        public object SpecialFolders => throw new NotSupportedException();
        public object Environment(object Type) => throw new NotSupportedException();
        public int Run(string Command, ref object WindowStyle, ref object WaitOnReturn) => throw new NotSupportedException();
        public int Popup(string Text, ref object SecondsToWait, ref object Title, ref object Type) => throw new NotSupportedException();
        public string ExpandEnvironmentStrings(string Src) => throw new NotSupportedException();
        public object RegRead(string Name) => throw new NotSupportedException();
        public void RegWrite(string Name, ref object Value, ref object Type) => throw new NotSupportedException();
        public void RegDelete(string Name) => throw new NotSupportedException();
    }

    public class WshShortcut : IWshShortcut
    {
        private readonly Dictionary<string, string> m_values = new Dictionary<string, string>();

        public WshShortcut(string fullName)
        {
            FullName = fullName;
        }

        private string Get(string name) => m_values.TryGetValue(name, out string value) ? value : "";

        public string FullName { get; private set; }
        public string Arguments { get => Get("Arguments"); set => m_values["Arguments"] = value; }
        public string Description { get => Get("Description"); set => m_values["Description"] = value; }
        public string Hotkey { get => Get("Hotkey"); set => m_values["Hotkey"] = value; }
        public string IconLocation { get => Get("IconLocation"); set => m_values["IconLocation"] = value; }
        public string RelativePath { set => m_values["RelativePath"] = value; }
        public string TargetPath { get => Get("TargetPath"); set => m_values["TargetPath"] = value; }
        public int WindowStyle { get => int.TryParse(Get("WindowStyle"), out int style) ? style : 1; set => m_values["WindowStyle"] = value.ToString(); }
        public string WorkingDirectory { get => Get("WorkingDirectory"); set => m_values["WorkingDirectory"] = value; }

        public void Load(string PathLink)
        {
            FullName = PathLink;
            m_values.Clear();
            foreach (string line in File.ReadAllLines(PathLink))
            {
                int equals = line.IndexOf('=');
                if (equals > 0)
                    m_values[line.Substring(0, equals)] = line.Substring(equals + 1);
            }
        }

        public void Save()
        {
            File.WriteAllLines(FullName, m_values.Select(v => v.Key + "=" + v.Value));
        }
    }
}

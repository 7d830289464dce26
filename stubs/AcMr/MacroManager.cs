// Stand-in for the CAD system's action recorder module: the collection of macros: one file each (<name>.actmx) in the folder of
// ACTRECPATH, read when the module starts. Each macro is a command of its name (CommandFlags.ActionMacro),
// which plays it back; the list of recently played or saved macros is kept in the user's registry.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.MacroRecorder
{
    public class MacroManager : IMacroManager
    {
        public const string MacroFileExt = ".actmx";
        private const int NameLimit = 31;
        private readonly List<MacroProxy> proxies = new List<MacroProxy>();

        public event MacroNameCollectionEventHandler MacroCollectionModified;

        public event MacroMRUListEventHandler MacroMRUListModified;

        public static string GetDefaultSavePath(string name)
        {
            return Path.Combine(Folder, name + MacroFileExt);
        }

        private static string Folder => Convert.ToString(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("ACTRECPATH"));

        private static string MruKey => HostApplicationServices.Current.UserRegistryProductRootKey + @"\Applications\AcMr\MRU";

        public IList<string> MacroNames => proxies.Select(p => p.Name).ToList();

        /// <summary>The recently played or saved macros, the latest first.</summary>
        public List<string> MRUList
        {
            get
            {
                using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(MruKey))
                    return key.GetValueNames().OrderBy(n => n, StringComparer.Ordinal).Select(n => key.GetValue(n) as string)
                        .Where(n => !string.IsNullOrEmpty(n) && HasMacro(n)).Reverse().ToList();
            }
        }

        /// <summary>Reads the macros of the folder and makes each a command (those of an earlier start are dropped).</summary>
        internal void Load()
        {
            foreach (MacroProxy proxy in proxies)
                Autodesk.AutoCAD.Internal.Utils.RemoveCommand("ACMR", proxy.Name);
            proxies.Clear();
            if (!Directory.Exists(Folder))
                return;
            foreach (string file in Directory.GetFiles(Folder, "*" + MacroFileExt).OrderBy(f => f, StringComparer.OrdinalIgnoreCase))
                LoadMacro(file);
        }

        public IMacroNode LoadMacro(string path)
        {
            string name = Path.GetFileNameWithoutExtension(path);
            if (!HasMacro(name))
                Attach(new MacroProxy(this, name, null));
            return GetMacro(name, true);
        }

        public IMacroNode CreateNewMacro()
        {
            // The first free name ActMacro001, ActMacro002, ...
            string name;
            int n = 0;
            do
                name = "ActMacro" + (++n).ToString("000");
            while (HasMacro(name) || File.Exists(GetDefaultSavePath(name)));
            var macro = new MacroNode(name);
            proxies.Add(new MacroProxy(this, name, macro));
            return macro;
        }

        public bool HasMacro(string name)
        {
            return GetProxy(name) != null;
        }

        public MacroProxy GetProxy(string name)
        {
            return proxies.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
        }

        public MacroProxy GetProxy(INode macro)
        {
            return proxies.FirstOrDefault(p => p.Macro == macro);
        }

        public IMacroNode GetMacro(string name, bool load)
        {
            return GetProxy(name)?.Macro;
        }

        /// <summary>What the name is worth for a new macro.</summary>
        public MacroNameStatus ValidateMacroName(string name)
        {
            if (string.IsNullOrWhiteSpace(name))
                return MacroNameStatus.Empty;
            if (name.Length > NameLimit)
                return MacroNameStatus.TooLong;
            if (name.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 || name.IndexOfAny(new[] { ' ', '\\', '/', ':', '*', '?', '"', '<', '>', '|', '\'', '(', ')', ';' }) >= 0)
                return MacroNameStatus.InvalidCharacters;
            MacroProxy proxy = GetProxy(name);
            if (proxy != null)
            {
                if (proxy.Status != MacroProxy.StatusFlag.Idle)
                    return MacroNameStatus.MacroIsInPlaybackMode;
                return proxy.ReadOnly ? MacroNameStatus.MacroIsReadOnly : MacroNameStatus.Reserved;
            }
            if (Autodesk.AutoCAD.Internal.Utils.IsCommandDefined(name))
                return MacroNameStatus.ConflictWithCommand;
            return MacroNameStatus.ValidName;
        }

        /// <summary>Writes the macro into its file (under its proxy's name) and makes it a command.</summary>
        public bool SaveMacro(IMacroNode macro, SaveMacroFlag flags)
        {
            MacroProxy proxy = GetProxy(macro);
            if (proxy == null || proxy.ReadOnly)
                return false;
            if ((flags & SaveMacroFlag.ReplaceExisting) == 0 && (flags & SaveMacroFlag.SaveOptions) == 0
                && proxies.Any(p => p != proxy && string.Equals(p.Name, proxy.Name, StringComparison.OrdinalIgnoreCase)))
                return false;
            string oldName = macro.Name;
            macro.Name = proxy.Name;
            try
            {
                MacroFile.Write(macro, proxy.PathName);
            }
            catch (System.Exception ex) when (ex is IOException || ex is UnauthorizedAccessException)
            {
                RecorderServices.Instance().TaskDialogUtilities.Error(false, ex.Message);
                return false;
            }
            Attach(proxy);
            if (!string.Equals(oldName, proxy.Name, StringComparison.OrdinalIgnoreCase))
            {
                // Saved under a new name: the old name's command, file and place in the list go.
                Autodesk.AutoCAD.Internal.Utils.RemoveCommand("ACMR", oldName);
                if (File.Exists(GetDefaultSavePath(oldName)))
                    File.Delete(GetDefaultSavePath(oldName));
                RemoveFromMru(oldName);
                FireMacroCollectionModified(this, new MacroProxyModifiedEventArgs(proxy, MacroProxyModifiedEventArgs.EventId.Renamed) { OriginalMacroName = oldName });
            }
            FireMacroCollectionModified(this, new MacroProxyModifiedEventArgs(proxy, MacroProxyModifiedEventArgs.EventId.macroFileSaved));
            AddToMru(proxy.Name);
            return true;
        }

        /// <summary>Drops the macro and its command; with deleteFile its file too.</summary>
        public void RemoveMacro(string name, bool deleteFile)
        {
            MacroProxy proxy = GetProxy(name);
            if (proxy == null)
                return;
            proxies.Remove(proxy);
            Autodesk.AutoCAD.Internal.Utils.RemoveCommand("ACMR", proxy.Name);
            if (deleteFile && File.Exists(proxy.PathName))
                File.Delete(proxy.PathName);
            RemoveFromMru(proxy.Name);
        }

        /// <summary>A copy of the macro under a new name, saved in its own file.</summary>
        public IMacroNode CloneMacro(IMacroNode macro)
        {
            MacroProxy source = GetProxy(macro);
            string name;
            int n = 1;
            do
                name = macro.Name + "Copy" + (n++ == 1 ? "" : n.ToString());
            while (HasMacro(name) || File.Exists(GetDefaultSavePath(name)));
            File.Copy(source.PathName, GetDefaultSavePath(name));
            return LoadMacro(GetDefaultSavePath(name));
        }

        public void FireMacroCollectionModified(object sender, MacroProxyModifiedEventArgs e)
        {
            MacroCollectionModified?.Invoke(sender, e);
        }

        private void Attach(MacroProxy proxy)
        {
            if (!proxies.Contains(proxy))
                proxies.Add(proxy);
            Autodesk.AutoCAD.Internal.Utils.AddCommand("ACMR", proxy.Name, proxy.Name, CommandFlags.ActionMacro, () => Play(proxy));
        }

        /// <summary>Plays the macro back: its commands run again (a paused one says so), its messages are shown.</summary>
        internal void Play(MacroProxy proxy)
        {
            IMacroNode macro = proxy.Macro;
            Document document = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            RecorderServices services = RecorderServices.Instance();
            proxy.Status = MacroProxy.StatusFlag.Executing;
            services.RecorderFlags |= RecorderFlags.PlaybackActive;
            services.OnNodeModified(macro, macro, NodeModifiedEventArgs.EventId.MacroStarted);
            try
            {
                // This stub issues each command by its name alone, and for a paused one it only
                // prints a note and goes on. AutoCAD's Action Recorder instead feeds each command
                // the values recorded at its prompts, and at a node marked for user input it stops
                // playback until the user answers.
                foreach (INode node in macro.Children)
                {
                    if (node is CommandNode command)
                    {
                        if (command.Paused)
                            document.Editor.WriteMessage("\n" + LocalResources.PAUSE_FOR_INPUT + "\n");
                        document.Editor.Command(command.GlobalName);
                    }
                    else if (node is UserMessageNode message)
                        document.Editor.WriteMessage("\n" + message.Message + "\n");
                    else if (node is GetBasePointNode point)
                        Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("LASTPOINT", point.Value);
                }
            }
            finally
            {
                services.OnNodeModified(macro, macro, NodeModifiedEventArgs.EventId.MacroEnded);
                services.RecorderFlags &= ~RecorderFlags.PlaybackActive;
                proxy.Status = MacroProxy.StatusFlag.Idle;
                AddToMru(proxy.Name);
            }
        }

        private void AddToMru(string name)
        {
            List<string> list = MRUList;
            bool known = list.Remove(name);
            list.Insert(0, name);
            WriteMru(list);
            MacroMRUListModified?.Invoke(this, new MacroMRUListEventArgs(name, known ? MacroMRUListEventArgs.EventId.ActionActivated : MacroMRUListEventArgs.EventId.ActionAdded));
        }

        private void RemoveFromMru(string name)
        {
            List<string> list = MRUList;
            if (!list.Remove(name))
                return;
            WriteMru(list);
            MacroMRUListModified?.Invoke(this, new MacroMRUListEventArgs(name, MacroMRUListEventArgs.EventId.ActionRemoved));
        }

        /// <summary>Values MRU0001 (oldest) up to the latest, as the user interface reads the last one as the latest.</summary>
        private static void WriteMru(List<string> latestFirst)
        {
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKey(MruKey, false);
            using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(MruKey))
            {
                int n = 0;
                foreach (string name in Enumerable.Reverse(latestFirst))
                    key.SetValue("MRU" + (++n).ToString("0000"), name);
            }
        }
    }
}

// Stand-in for the CAD system: the core application object that holds the open documents.
namespace Autodesk.AutoCAD.ApplicationServices.Core
{
    public static class Application
    {
        /// <summary>A WPF window shown modally; Mono has no WPF, so the window's own ShowDialog runs where there is one.</summary>
        public static bool? ShowModalWindow(object window)
        {
            return (bool?)window.GetType().GetMethod("ShowDialog", System.Type.EmptyTypes).Invoke(window, null);
        }

        public static DocumentCollection DocumentManager { get; internal set; } = new DocumentCollection();

        public static UserConfigurationManager UserConfigurationManager { get; } = new UserConfigurationManager();

        /// <summary>The host's main window: there is none, so dialogs have no owner.</summary>
        public static Autodesk.AutoCAD.Windows.Window MainWindow { get; } = new Autodesk.AutoCAD.Windows.Window("CadHost");

        /// <summary>A system variable of the active drawing; DWGNAME, DWGPREFIX and DWGTITLED come from its file.</summary>
        public static object GetSystemVariable(string name)
        {
            var db = DocumentManager.MdiActiveDocument?.Database;
            if (db == null)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NoDocument);
            switch (name.ToUpperInvariant())
            {
                case "DWGNAME": return db.Filename.Length == 0 ? DocumentManager.MdiActiveDocument.Name : System.IO.Path.GetFileName(db.Filename);
                case "DWGPREFIX": return db.Filename.Length == 0 ? "" : System.IO.Path.GetDirectoryName(db.Filename) + System.IO.Path.DirectorySeparatorChar;
                case "DWGTITLED": return (short)(db.Filename.Length == 0 ? 0 : 1);
            }
            try
            {
                return db.GetSystemVariable(name);
            }
            catch (System.ArgumentException)
            {
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound);
            }
        }

        public static void SetSystemVariable(string name, object value)
        {
            DocumentManager.MdiActiveDocument.Database.SetSystemVariable(name, value);
        }

        /// <summary>An alert box: its message goes to the command line.</summary>
        public static void ShowAlertDialog(string message)
        {
            DocumentManager.MdiActiveDocument?.Editor.WriteMessage("\n[alert] " + message + "\n");
        }

        /// <summary>True when another program holds the file open (it can't be opened for writing alone).</summary>
        public static bool IsFileLocked(string fileName)
        {
            if (!System.IO.File.Exists(fileName))
                return false;
            try
            {
                using (new System.IO.FileStream(fileName, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None))
                    return false;
            }
            catch (System.IO.IOException)
            {
                return true;
            }
            catch (System.UnauthorizedAccessException)
            {
                return false;
            }
        }

        /// <summary>A system variable of the active drawing, or null when there is none of that name.</summary>
        public static object TryGetSystemVariable(string name)
        {
            try
            {
                return GetSystemVariable(name);
            }
            catch (Autodesk.AutoCAD.Runtime.Exception)
            {
                return null;
            }
        }

        public static event SystemVariableChangedEventHandler SystemVariableChanged;

        /// <summary>The host's idle time between commands (none here: the commands run one after another).</summary>
        public static event System.EventHandler Idle;

        public static event BeginQuitEventHandler BeginQuit;

        public static event System.EventHandler QuitAborted;

        /// <summary>Shows a WPF window modally over the host (WPF isn't there under Mono).</summary>
        public static bool? ShowModalWindow(System.IntPtr owner, object window, bool persistSizeAndPosition)
        {
            return (bool?)window.GetType().GetMethod("ShowDialog", System.Type.EmptyTypes).Invoke(window, null);
        }

        /// <summary>Shows a WPF window without blocking the host (WPF isn't there under Mono).</summary>
        public static void ShowModelessWindow(System.IntPtr owner, object window, bool persistSizeAndPosition)
        {
            window.GetType().GetMethod("Show", System.Type.EmptyTypes).Invoke(window, null);
        }

        /// <summary>Over another WPF window.</summary>
        public static bool? ShowModalWindow(object owner, object window, bool persistSizeAndPosition)
        {
            return ShowModalWindow(System.IntPtr.Zero, window, persistSizeAndPosition);
        }
    }
}

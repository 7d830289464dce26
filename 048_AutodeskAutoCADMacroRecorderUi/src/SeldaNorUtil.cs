using System;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows;
using System.Reflection;
using System.IO;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.ApplicationServices;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using RegistryKey = Autodesk.AutoCAD.Runtime.RegistryKey;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Ribbon;
using System.Windows.Controls;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.MacroRecorderUi
{

    class SeldaNorUtil
    {
        [DllImport("user32.dll")]
        internal static extern int GetCursorPos(ref System.Drawing.Point lpPoint);
        [DllImport("user32.dll")]
        internal static extern int SetCursorPos(int x, int y);
        
        /// <summary>
        /// The message is appended as the last child of one node. With no UI node, that is the
        /// active node. With a UI node, it is the parent of that node's INode. When neither gives a
        /// parent, it is the root.
        /// </summary>
        static internal void AddMessageNode(string message, IUiNode uiNode = null)
        {
            Autodesk.AutoCAD.MacroRecorder.IRecorder rec = RecorderServices.Instance().GetDocumentData().MacroRecorder;
            if (!DebugUtil.Verify(rec != null && rec.RootNode != null))
            {
                return; // Should never get here.
            }

            UserMessageNode messageNode = new UserMessageNode();
            messageNode.Message = message;

            INode parentNode = null;
            if (uiNode == null)
            {
                parentNode = rec.ActiveNode;
            }
            else if (uiNode.INode != null)
            {
                parentNode = uiNode.INode.Parent;
            }

            if (parentNode != null)
            {
                parentNode.Children.Add(messageNode);
            }
            else
            {
                rec.RootNode.Children.Add(messageNode);
            }
        }
        #region Set Nodes' Point Relative Properties Helper Functions
        internal enum RelativeState
        {
            AllPointsRelative = 0,
            AllPointsAreRelative = AllPointsRelative,
            SomePointsRelative = 1,
            NonePointsRelative = 2,
            NonePointsCanRelative = 3
        }

        /// <summary>
        /// This function gets the points relativeness of the children nodes.
        /// </summary>
        /// <param name="node">The root being probed.</param>
        /// <returns>If all its children are relative, return RelativeState.AllPointsRelative.
        /// If none of its children is relative, return RelativeState.NonePointsRelative.
        /// If not either above, return RelativeState.SomePointsRelative.
        /// If none of its children points can be set relative, return RelativeState.NonePointsCanRelative.
        /// </returns>
        internal static RelativeState GetPointsRelativeState(INode node)
        {
            if (node == null)
            {
                return RelativeState.NonePointsCanRelative;
            }

            // NonePointsCanRelative is the neutral value. It is replaced by the first child state
            // that isn't neutral, and it never makes the result mixed. Example: this node absolute
            // with a relative child gives SomePointsRelative; children relative, neutral, relative
            // give AllPointsRelative.
            RelativeState RelativeStateList = RelativeState.NonePointsCanRelative;
            if (node is IGetPointNode)
            {
                IGetPointNode getPointNode = node as IGetPointNode;
                // If the point can be relative, take the state from its relative property.
                if (getPointNode.CanBeRelative == true)
                {
                    RelativeStateList = getPointNode.Relative ? RelativeState.AllPointsRelative : RelativeState.NonePointsRelative;
                }
            }

            for (int i = 0; i < node.Children.Count; i++)
            {
                // The recursion covers the whole subtree, so the call depth follows the tree
                // depth.
                RelativeState tempState = GetPointsRelativeState(node.Children[i]);
                // Once returned RelativeState.SomePointsRelative, return directly since we don't need to find
                // any further. Since this is already the upmost status.
                if (tempState == RelativeState.SomePointsRelative)
                {
                    return RelativeState.SomePointsRelative;
                }

                if (RelativeStateList == RelativeState.NonePointsCanRelative)
                {
                    RelativeStateList = tempState;
                }
                else if (RelativeStateList != tempState &&
                    tempState != RelativeState.NonePointsCanRelative)
                {
                    return RelativeState.SomePointsRelative;
                }
            }

            return RelativeStateList;
        }

        /// <summary>
        /// Given a root node as a parameter, this function will set the relative property of the node to bRelative.
        /// </summary>
        /// <param name="node">The root node being probe and set its children properties.</param>
        /// <param name="bRelative">true: all points in the tree are set to be relative.
        /// false: all points in the tree are set to be non-relative.</param>
        internal static void SetPointsRelativeState(INode node, bool bRelative)
        {
            if (node == null)
            {
                return;
            }

            if (node is IGetPointNode)
            {
                IGetPointNode getPointNode = node as IGetPointNode;
                // If the relative property differs, update it; a point that can't be relative stays non-relative.
                if (getPointNode.Relative != bRelative)
                {
                    // A point that can't be relative is set to false whenever its value differs
                    // from bRelative, so passing true never makes it relative.
                    getPointNode.Relative = getPointNode.CanBeRelative ? bRelative : false;
                }
            }

            for (int i = 0; i < node.Children.Count; i++)
            {
                SetPointsRelativeState(node.Children[i], bRelative);
            }
        }
        #endregion

        #region Preference Helper Functions

        internal enum Preference
        {
            /// <summary>
            /// Bit flags held in the ACTUI system variable, and several may be set at once. For
            /// example, 6 means expand on recording plus prompt for name.
            /// </summary>
            ExpandOnPlayback = 0x01,
            ExpandOnRecording = 0x02,
            PromptForName = 0x04
        };

        internal static bool IsPromptForName()
        {
            // Example: ACTUI 5 has bit 4 set, so this returns true; 3 returns false.
            return Convert.ToBoolean(
                (((Preference)Convert.ToInt16(Application.GetSystemVariable("ACTUI"))
                & Preference.PromptForName))
                );
        }
        #endregion

        internal static MenuItem FindContextMenuItem(ContextMenu ctxMenu, MenuItem menuItemToFind)
        {
            foreach (Object obj in ctxMenu.Items)
            {
                if (obj is MenuItem)
                {
                    MenuItem item = obj as MenuItem;
                    // Items are matched by Tag reference, not by the MenuItem itself, so an item
                    // in another menu with the same Tag object is found. Two null Tags also match.
                    // Only the first match is returned.
                    if (item.Tag == menuItemToFind.Tag)
                    {
                        return item;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// This function returns the panel to be used in Action Recorder tab.
        /// </summary>
        /// <returns>Returns the panel being used. Null if panel not found.</returns>
        internal static RibbonPanel GetActionRecorderPanel()
        {
            // Returns null while the ribbon palette or its control doesn't exist, so callers must
            // handle a missing panel.
            if(RibbonServices.RibbonPaletteSet == null)
            { return null; }

            RibbonControl control = RibbonServices.RibbonPaletteSet.RibbonControl;
            if (control == null)
            {
                return null;
            }

            return control.FindPanel("ID_PanelActionRecorder", false);
        }

        internal static void LockActionRecorderUi()
        {
            // Both the ribbon panel and the tree panel are switched, and either is skipped when it
            // doesn't exist.
            RibbonPanel panel = GetActionRecorderPanel();
            if (panel != null)
            {
                panel.IsEnabled = false;
            }
            if (UiServices.Instance().TreePanel != null)
            {
                UiServices.Instance().TreePanel.IsEnabled = false;
            }
        }

        internal static void UnlockActionRecorderUi()
        {
            RibbonPanel panel = GetActionRecorderPanel();
            if (panel != null)
            {
                panel.IsEnabled = true;
            }
            if (UiServices.Instance().TreePanel != null)
            {
                UiServices.Instance().TreePanel.IsEnabled = true;
            }
        }

        /// <summary>
        /// This function will animate the Ribbon panel. Used at the beginning of recording or playing.
        /// </summary>


        internal static void StartRecorderPanelAnimation(RecordingMode mode)
        {
            RibbonPanel panel = GetActionRecorderPanel();
            if (panel == null)
            {
                return;
            }

            //Reveal the Panel
            panel.AnimationMode = Autodesk.Internal.Windows.RibbonPanelAnimationMode.Reveal;
        }

        /// <summary>
        /// This function will reveal the Ribbon panel. Used at the end of recording or playing.
        /// </summary>
        internal static void ShowRecorderPanel(RecordingMode mode)
        {
            int iActui = int.Parse(Application.GetSystemVariable("ACTUI").ToString());
            // A remainder of 0 means neither expand bit (1 or 2) is set, as with ACTUI 0 or 4, so
            // there is nothing to expand.
            if (iActui % 4 == 0)
            {
                return;
            }

            // Example: ACTUI 5 expands on playback but not on recording; 7 expands on both.
            if (mode == RecordingMode.Playback && (iActui & (int)Preference.ExpandOnPlayback) == (int)Preference.ExpandOnPlayback ||
                mode == RecordingMode.Recording && (iActui & (int)Preference.ExpandOnRecording) == (int)Preference.ExpandOnRecording)
            {
                //Expand the ribbon now because the display has been updated.
                RibbonPanel panel = GetActionRecorderPanel();
                if (panel == null)
                {
                    return;
                }

                // If the ribbon tab holding the panel is active,
                // expand, otherwise do nothing
                RibbonTab activeTab = panel.Tab;      
                // The panel is pinned and expanded only when its tab is the active one.
                if(activeTab.IsActive)
                {
                    panel.IsPinned = true;
                    panel.IsCollapsed = false;
                }

            }
        }

        internal static string FindLatestActionInMRU()
        {
            // The key under the current user's product root is opened read-only, and the result is
            // null if the key is missing.
            System.String mruPath = HostApplicationServices.Current.UserRegistryProductRootKey +
                "\\Applications\\AcMr\\MRU";
            string strMacroName = null;
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(mruPath, false))
            {
                if (key == null)
                    return null;

                // Only non-empty string values count, and the last one returned by GetValueNames
                // wins.
                foreach (String value in key.GetValueNames())
                {
                    if (key.GetValueKind(value) == Microsoft.Win32.RegistryValueKind.String)
                    {
                        String strValue = key.GetValue(value) as String;
                        if (DebugUtil.Verify(!string.IsNullOrEmpty(strValue)))
                        {
                            strMacroName = strValue;
                        }
                    }
                }
            }

            return strMacroName;
        }

        private static string GetApplicationFolder()
        {
            return Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
        }

        public static bool RunBFMigrator(string inputFilePath, string outputFilePath)
        {
            string appFolder = GetApplicationFolder();
            // The migrator is expected in a BFMigrator folder beside this assembly.
            string exeFilePath = Path.Combine(appFolder, "BFMigrator", "BFMigrator.exe");
            try
            {
                System.Diagnostics.ProcessStartInfo startProc =
                    new System.Diagnostics.ProcessStartInfo(exeFilePath);
                // Each path is passed as its own quoted argument. A null path becomes an empty
                // argument, so the output path keeps the second position.
                startProc.Arguments = "\"" + (inputFilePath ?? string.Empty) + "\" \"" + (outputFilePath ?? string.Empty) + "\"";
                startProc.CreateNoWindow = true;
                startProc.UseShellExecute = false;
                startProc.RedirectStandardOutput = true;

                using (System.Diagnostics.Process proc = new System.Diagnostics.Process())
                {
                    proc.StartInfo = startProc;
                    proc.Start();
                    proc.StandardOutput.ReadToEnd();
                    // Blocks the caller until the migrator exits. Success is exit code 0; any
                    // exception, such as a missing executable, gives false.
                    proc.WaitForExit();
                    return proc.ExitCode == 0;
                }
            }
            catch (System.Exception)
            {
                return false;
            }
        }

        internal static void RefreshCursor()
        {
            System.Drawing.Point Pos = new System.Drawing.Point();
            // Moves the cursor to the position it already has, and does nothing unless that
            // position could be read.
            if (GetCursorPos(ref Pos) == 1)
            {
                SetCursorPos(Pos.X, Pos.Y);
            }
            return;
        }

        [System.Runtime.InteropServices.DllImport("User32.dll")]
        private static extern IntPtr SetFocus(IntPtr hWnd);

        public static IntPtr SetFocusToAcadMainFrame()
        {
            // Returns the window that had focus before, or zero if the call failed.
            return SetFocus(Application.MainWindow.Handle);
        }

        /// <summary>The ribbon item's tool tip: its text is the resource of the key, else the key.</summary>
        internal static RibbonToolTip GetToolTip(string key)
        {
            return new RibbonToolTip { Content = LocalResources.ResourceManager.GetString(key, LocalResources.Culture) ?? key };
        }
    }
}

/*
 * Builds the macro recorder's ribbon controls (record/stop, play, user input, user message, base
 * point, manage) and keeps them in step with recorder state. At start-up the extension checks
 * whether an assembly named "AcMr" is present. If it is not, the extension waits for that
 * assembly's deferred load and then hooks the buttons already created. Each button registers
 * itself in RibbonItemFactory's static fields and acts as its own ICommand. Execute either queues
 * a command string through RibbonItemCmdHelper, which logs ribbon context first, or clicks a
 * context-menu item of the selected tree node. StateChanged handlers recompute text, image,
 * enabled and checked state from UI and recorder document data.
 */
using Autodesk.AutoCAD.Runtime;
using System;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// AutoCAD calls Initialize when it loads this extension and Terminate on shutdown. Together
    /// they set RibbonItemFactory.IsAcMrLoaded, which decides whether buttons subscribe to events
    /// in their own constructors or later through RibbonItemFactory.SetupEventListener.
    /// </summary>
    public class ThisApplication : IExtensionApplication
    {
        void Autodesk.AutoCAD.Runtime.IExtensionApplication.Initialize()
        {
            // Scans the assemblies already in the domain, comparing names case-insensitively, so
            // "acmr" matches too. On a match the flag is set and the method returns without
            // subscribing to deferred loads, because buttons constructed from then on subscribe
            // themselves.
            foreach (Assembly assembly in AppDomain.CurrentDomain.GetAssemblies())
            {
                AssemblyName assemblyName = assembly.GetName();
                if (assemblyName != null)
                {
                    if (string.Compare(assemblyName.Name, "AcMr", StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        RibbonItemFactory.IsAcMrLoaded = true;
                        return;
                    }
                }
            }

            // Reached only when no "AcMr" assembly is loaded yet; the handler below finishes the
            // setup once it appears.
            ExtensionLoader.DeferredAssemblyLoad += new DeferredAssemblyLoadEventHandler(domain_AssemblyLoad);
        }

        /// <summary>
        /// Runs for each deferred assembly load. A null assembly or name is ignored, so only a real
        /// "AcMr" load completes setup.
        /// </summary>
        private void domain_AssemblyLoad(object sender, DeferredAssemblyLoadEventArgs  args)
        {
            System.Reflection.Assembly loadedAssembly = args.LoadedAssembly;
            if ( loadedAssembly == null )
            {
                return;
            }

            AssemblyName assemblyName = loadedAssembly.GetName();
            if ( assemblyName == null )
            {
                return;
            }

            if ( string.Compare ( assemblyName.Name, "AcMr", StringComparison.OrdinalIgnoreCase ) == 0 )
            {
                // The flag is set before hooking. Buttons constructed afterwards therefore
                // subscribe in their constructors, while SetupEventListener covers buttons built
                // earlier that skipped subscription.
                RibbonItemFactory.IsAcMrLoaded = true;
                RibbonItemFactory.SetupEventListener();
                // Removing with a freshly created delegate works because delegate equality
                // compares target and method, so this handler completes the setup once and then
                // detaches.
                ExtensionLoader.DeferredAssemblyLoad -= new DeferredAssemblyLoadEventHandler(domain_AssemblyLoad);
            }
        }

        void Autodesk.AutoCAD.Runtime.IExtensionApplication.Terminate()
        {
            // Detaches the deferred-load handler in case "AcMr" never loaded during the session.
            ExtensionLoader.DeferredAssemblyLoad -= new DeferredAssemblyLoadEventHandler(domain_AssemblyLoad);
        }
    }

    /// <summary>
    /// Sends a command string to a document on behalf of a ribbon button, first recording the
    /// ribbon context for logging when CipUtils reports it is operational.
    /// </summary>
    public class RibbonItemCmdHelper
    {
        /// <summary>
        /// Logging needs the ribbon palette set and its control. If either is null, or CipUtils is
        /// not operational, the command is still sent. The returned ErrorStatus comes only from
        /// SendStringToExecuteHelper, so logging never changes the result.
        /// </summary>
        public static ErrorStatus RibbonItemSendStringToExecute(Autodesk.AutoCAD.ApplicationServices.Document doc, string command, bool activate, bool wrapUpInactiveDoc, bool echoCommand)
        {
            if (Autodesk.AutoCAD.Internal.CipUtils.Instance().IsOperational())
            {
                if (Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet != null &&
                    Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet.RibbonControl != null)
                {
                    Autodesk.Windows.RibbonControl ribbon = Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet.RibbonControl;
                    // Both names default to empty strings, so logging still receives non-null
                    // values when there is no active tab or no recorder panel.
                    string activeTabName = "";
                    string activePanelName = "";
                    if (ribbon.ActiveTab != null)
                    {
                        activeTabName = ribbon.ActiveTab.Title;

                        // The panel name comes from the action recorder panel, not from the active
                        // tab, and is read only when some tab is active.
                        Autodesk.Windows.RibbonPanel recorderPanel = SeldaNorUtil.GetActionRecorderPanel();
                        if (recorderPanel != null && recorderPanel.Source != null)
                        {
                            activePanelName = recorderPanel.Source.Title;
                        }
                    }

                    Autodesk.Internal.Windows.RibbonDock dockState = Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet.DockState;
                    // Converts the dock side to a number for the log: Left 1, Top 2, Right 3,
                    // Bottom 4. Any other dock state leaves 0.
                    int dockStateInt = 0;
                    switch (dockState)
                    {
                        case Autodesk.Internal.Windows.RibbonDock.Left:
                            dockStateInt = 1;
                            break;

                        case Autodesk.Internal.Windows.RibbonDock.Top:
                            dockStateInt = 2;
                            break;

                        case Autodesk.Internal.Windows.RibbonDock.Right:
                            dockStateInt = 3;
                            break;

                        case Autodesk.Internal.Windows.RibbonDock.Bottom:
                            dockStateInt = 4;
                            break;
                    }


                    Autodesk.AutoCAD.Internal.CipUtils.Instance().LogRibbonItemCommandExecute(command, activeTabName, activePanelName, false, dockStateInt, null);
                }
            }
            // Sent whether or not logging ran; activate, wrapUpInactiveDoc and echoCommand pass
            // through unchanged.
            return Autodesk.AutoCAD.MacroRecorder.Util.SendStringToExecuteHelper(doc, command, activate, wrapUpInactiveDoc, echoCommand);
        }
    }

    /// <summary>
    /// Static registry of the recorder buttons. Each button constructor stores itself in its field,
    /// so only the most recently constructed instance of each type is reached, and a field stays
    /// null until its button is built.
    /// </summary>
    public class RibbonItemFactory
    {
        internal static RecorderButtonItem m_recorderItem;
        internal static PlaybackButtonItem m_playbackItem;
        internal static UserInputButtonItem m_userInputItem;
        internal static UserMessageButtonItem m_userMessageItem;
        internal static PreferenceButtonItem m_preferenceItem;
        internal static RecorderComboBoxItem m_comboboxItem;
        internal static BasePointButtonItem m_basePointItem;
        internal static ManageMacrosButtonItem m_manageMacrosItem;
        /// <summary>
        /// Read by every MrRibbonButton and MrToggleRibbonButton constructor. While it is false,
        /// buttons skip subscribing until SetupEventListener runs.
        /// </summary>
        private static bool m_isAcMrLoaded = false;

        internal static RecorderComboBoxItem ComboboxItem
        {
            get { return m_comboboxItem; }
        }

        public static bool IsAcMrLoaded
        {
            get { return m_isAcMrLoaded; }
            set { m_isAcMrLoaded = value; }
        }

        /// <summary>
        /// Called when "AcMr" loads late, to subscribe buttons created before then. The null checks
        /// skip buttons that were never constructed.
        /// </summary>
        public static void SetupEventListener()
        {
            if (m_recorderItem != null)
            {
                m_recorderItem.SetupEventListener();
            }

            if (m_playbackItem != null)
            {
                m_playbackItem.SetupEventListener();
            }

            if (m_userInputItem != null)
            {
                m_userInputItem.SetupEventListener();
            }

            if (m_userMessageItem != null)
            {
                m_userMessageItem.SetupEventListener();
            }

            if (m_preferenceItem != null)
            {
                m_preferenceItem.SetupEventListener();
            }

            if (m_comboboxItem != null)
            {
                m_comboboxItem.SetupEventListener();
            }

            if (m_basePointItem != null)
            {
                m_basePointItem.SetupEventListener();
            }

            if (m_manageMacrosItem != null)
            {
                m_manageMacrosItem.SetupEventListener();
            }
        }
    }

    /// <summary>
    /// Ribbon item for the action tree that only supplies a tooltip looked up by the
    /// "actionTreeToolTip" key.
    /// </summary>
    public class ActionRecorderTreeViewRibbonItem : Autodesk.Windows.RibbonItem
    {
        public ActionRecorderTreeViewRibbonItem()
        {
            ToolTip = SeldaNorUtil.GetToolTip("actionTreeToolTip");
        }
    }

    /// <summary>
    /// Base class for the recorder push buttons. It subscribes to UiServices.StateChanged at
    /// construction only when "AcMr" is already loaded; otherwise
    /// RibbonItemFactory.SetupEventListener does it later. m_mode caches the last recording mode a
    /// subclass acted on.
    /// </summary>
    public class MrRibbonButton : Autodesk.Windows.RibbonButton
    {
        protected RecordingMode m_mode;

        /// <summary>
        /// SetupEventListener is virtual, so a subclass override runs here, before the subclass
        /// constructor body. The subclass field initializers have already run by then.
        /// </summary>
        public MrRibbonButton()
        {
            if (RibbonItemFactory.IsAcMrLoaded)
            {
                SetupEventListener();
            }
        }

        public virtual void SetupEventListener()
        {
            UiServices.Instance().StateChanged += new UiStateChangeEventHandler(m_uiServices_StateChanged);
        }

        /// <summary>
        /// Empty by default, so a button that does not override it, such as ManageMacrosButtonItem,
        /// ignores state changes.
        /// </summary>
        protected virtual void m_uiServices_StateChanged(System.Object sender, UiStateChangeEventArgs ea)
        {
        }
    }

    /// <summary>
    /// Toggle-button counterpart of MrRibbonButton with the same deferred subscription rule;
    /// UserInputButtonItem builds on it to show a checked state.
    /// </summary>
    public class MrToggleRibbonButton : Autodesk.Windows.RibbonToggleButton
    {
        protected RecordingMode m_mode;

        public MrToggleRibbonButton()
        {
            if (RibbonItemFactory.IsAcMrLoaded)
            {
                SetupEventListener();
            }
        }

        public virtual void SetupEventListener()
        {
            UiServices.Instance().StateChanged += new UiStateChangeEventHandler(m_uiServices_StateChanged);
        }

        protected virtual void m_uiServices_StateChanged(System.Object sender, UiStateChangeEventArgs ea)
        {
        }
    }

    /// <summary>
    /// A single button that starts recording when idle and stops recording or playback otherwise.
    /// Its text, tooltip and large image follow the current recording mode.
    /// </summary>
    public class RecorderButtonItem : MrRibbonButton, System.Windows.Input.ICommand
    {
        /// <summary>
        /// Backs CanExecute and changes only through SetCanExecute, which tracks whether playback
        /// is active.
        /// </summary>
        private bool mbExecute = true;

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return mbExecute;
        }

        /// <summary>
        /// Dispatches on the UI document's recording mode. With no UiServices or no document data
        /// it does nothing.
        /// </summary>
        public void Execute(object parameter)
        {
            if (UiServices.Instance() == null)
                return;

            UIDocData docData;
            docData = UiServices.Instance().GetDocData();
            if (docData == null)
                return;
            RecordingMode mode;
            mode = docData.Mode;

            switch (mode)
            {
                case RecordingMode.Idle:

                    Autodesk.AutoCAD.ApplicationServices.Document dctSendString;
                    dctSendString = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                    if (dctSendString != null)
                    {
                        // The underscore prefix asks for the command's global name, so the string
                        // works whatever the AutoCAD language.
                        if (RibbonItemCmdHelper.RibbonItemSendStringToExecute(dctSendString, "_ACTRECORD\n",
                            true /*activate*/, false /*wrapUpInactiveDoc*/, true /*echoCommand*/) != ErrorStatus.OK)
                        {
                        }
                    }
                    break;

                case RecordingMode.Recording:

                    Autodesk.AutoCAD.ApplicationServices.Document dctSendString1;
                    dctSendString1 = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                    if (dctSendString1 != null)
                    {
                        // The leading apostrophe queues ACTSTOP as a transparent command, so it
                        // can be entered while another command is in progress during recording.
                        if (RibbonItemCmdHelper.RibbonItemSendStringToExecute(dctSendString1, "'_ACTSTOP\n",
                            true /*activate*/, false /*wrapUpInactiveDoc*/, true /*echoCommand*/) != ErrorStatus.OK)
                        {
                        }
                    }
                    break;

                case RecordingMode.Playback: // SendStringToExecute is not working for playback

                    // Unlike the other cases, the ^C goes straight to SendStringToExecuteHelper,
                    // so it is neither logged nor echoed.
                    Autodesk.AutoCAD.ApplicationServices.Document dctSendString2;
                    dctSendString2 = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                    if (dctSendString2 != null)
                    {
                        //Following the same way as Ctrl-I we stop the playback by posting ^C.
                        Autodesk.AutoCAD.MacroRecorder.Util.SendStringToExecuteHelper(dctSendString2,
                            "\x03" /*^C*/,
                            true /*activate*/, false /*wrapUpInactiveDoc*/, false /*echoCommand*/);
                    }
                    break;

                default:
                    break;
            }
            // After dispatch, enablement is recomputed from the PlaybackActive flag. A set
            // PlaybackActive bit makes the AND non-zero and disables the button; a clear bit
            // enables it.
            IsEnabled = ((MacroRecorder.RecorderServices.Instance().RecorderFlags &
                           Autodesk.AutoCAD.MacroRecorder.RecorderFlags.PlaybackActive) == 0);
        }

        /// <summary>
        /// Raises CanExecuteChanged only on a real change, for example true to false, so the ribbon
        /// requeries CanExecute only when the answer differs.
        /// </summary>
        private void SetCanExecute(bool bExecute)
        {
            if (mbExecute == bExecute)
                return;
            mbExecute = bExecute;

            if (CanExecuteChanged != null)
                CanExecuteChanged(this, new EventArgs());
        }

        /// <summary>
        /// Runs after the base has initialized. The record text is the starting state, and
        /// StateChanged replaces it once the mode changes.
        /// </summary>
        protected override void OnInitialized(object sender, EventArgs e)
        {
            base.OnInitialized(sender, e);

            Text = LocalResources.RIBBONBUTTON_DISPLAYNAME_RECORD;
            ShowText = true;
            Orientation = System.Windows.Controls.Orientation.Vertical;
        }

        /// <summary>
        /// Subscribes to theme changes with an anonymous delegate. On "CurrentTheme" it raises the
        /// large-image property change, so LargeImageOverride is read again and the themed image is
        /// fetched.
        /// </summary>
        public RecorderButtonItem()
        {
            Autodesk.Windows.Themes.ThemeManager.PaletteSettings.PropertyChanged += delegate(object sender,
                System.ComponentModel.PropertyChangedEventArgs e) // update image source when theme changes
            {
                if (e.PropertyName == "CurrentTheme")
                {
                    NotifyPropertyChanged(Autodesk.Windows.RibbonItem.LargeImagePropertyName);
                }
            };

            ToolTip = SeldaNorUtil.GetToolTip("createToolTip");
            // The button handles its own command, so the ribbon calls this instance's CanExecute
            // and Execute.
            CommandHandler = this;

            if(RibbonItemFactory.IsAcMrLoaded)
            {
                // Runs only when "AcMr" is loaded. It re-registers the recorder panel visibility
                // handler, unhooking first. If the recorder panel's tab is already active, it
                // calls Tab_Activated directly, since that activation took place before this
                // button existed.
                UiServices.Instance().UnhookRecorderPanelVisibleChangedEvent();
                UiServices.Instance().HookRecorderPanelVisibleChangedEvent();

                Autodesk.Windows.RibbonPanel recorderPanel = Autodesk.AutoCAD.MacroRecorderUi.SeldaNorUtil.GetActionRecorderPanel();
                if (recorderPanel != null)
                {
                    if (recorderPanel.Tab.IsActive)
                    {
                        UiServices.Instance().Tab_Activated(null, null);
                    }
                }
            }

            // Registers this instance for RibbonItemFactory.SetupEventListener, replacing any
            // earlier recorder button.
            RibbonItemFactory.m_recorderItem = this;
        }

        /// <summary>
        /// Adds a RecorderFlagsChanged subscription on top of the base StateChanged one, so
        /// CanExecute follows playback starting and ending.
        /// </summary>
        public override void SetupEventListener()
        {
            base.SetupEventListener();

            Autodesk.AutoCAD.MacroRecorder.RecorderServices.Instance().RecorderFlagsChanged +=
                    new Autodesk.AutoCAD.MacroRecorder.RecorderFlagsChangedEventHandler(RecorderButtonItem_RecorderFlagsChanged);
        }

        /// <summary>
        /// Recomputes CanExecute from the PlaybackActive bit: a set bit makes the command
        /// unavailable. CanExecuteChanged fires only if the value differs from before.
        /// </summary>
        private void RecorderButtonItem_RecorderFlagsChanged(System.Object services, EventArgs ea)
        {
            SetCanExecute((Autodesk.AutoCAD.MacroRecorder.RecorderServices.Instance().RecorderFlags &
                           Autodesk.AutoCAD.MacroRecorder.RecorderFlags.PlaybackActive) == 0);
        }

        /// <summary>
        /// Selection, combo-box and user-input events are ignored because this button reflects only
        /// the recording mode. Without document data the mode is taken as Idle.
        /// </summary>
        protected override void m_uiServices_StateChanged(System.Object sender, UiStateChangeEventArgs ea)
        {
            if(ea.Id == StateChangeEvent.SelectedNodeChanged || ea.Id == StateChangeEvent.ComboBoxSelectionChanged || ea.Id == StateChangeEvent.UserInputButtonChanged)
                return;

            RecordingMode mode = RecordingMode.Idle;

            UIDocData docData;
            docData = UiServices.Instance().GetDocData();
            if (docData != null)
            {
                mode = docData.Mode;
            }
            
            // Returns when the mode is unchanged, so text, tooltip and image refresh only on a
            // transition. For example, Idle to Recording switches to the stop text and tooltip,
            // and Recording to Playback keeps them but still raises the image change.
            if (m_mode == mode)
                return;            

            switch (mode)
            {
                case RecordingMode.Idle:
                    Text = LocalResources.RIBBONBUTTON_DISPLAYNAME_RECORD;
                    ToolTip = SeldaNorUtil.GetToolTip("createToolTip");
                    break;
                case RecordingMode.Playback:
                    Text = LocalResources.RIBBONBUTTON_DISPLAYNAME_STOP;
                    ToolTip = SeldaNorUtil.GetToolTip("stopToolTip");
                    break;
                case RecordingMode.Recording:
                    Text = LocalResources.RIBBONBUTTON_DISPLAYNAME_STOP;
                    ToolTip = SeldaNorUtil.GetToolTip("stopToolTip");
                    break;
            }
            // m_mode is stored before the notification, so LargeImageOverride, read in response,
            // sees the new mode.
            m_mode = mode;
            NotifyPropertyChanged(Autodesk.Windows.RibbonItem.LargeImagePropertyName);
        }

        /// <summary>
        /// Picks the large image by m_mode. Idle shows the record image, Recording and Playback
        /// share the stop image, and any other mode returns null.
        /// </summary>
        protected override System.Windows.Media.ImageSource LargeImageOverride
        {
            get
            {
                switch (m_mode)
                {
                    case RecordingMode.Idle:
                        return Autodesk.Windows.Themes.ThemeManager.ImageSources.Images["res:///%prodname%btn.xmx/$10/$RCDATA_32_RECORD_MR"];
                    case RecordingMode.Recording:
                    case RecordingMode.Playback:
                        return Autodesk.Windows.Themes.ThemeManager.ImageSources.Images["res:///%prodname%btn.xmx/$10/$RCDATA_32_STOP_MR"];
                    default:
                        break;
                }
                return null;
            }        
        }
    }

    /// <summary>
    /// Plays the macro whose name it holds by sending that name as a command. The name starts as
    /// the latest MRU entry and then follows the macro combo box.
    /// </summary>
    public class PlaybackButtonItem : MrRibbonButton, System.Windows.Input.ICommand
    {
        private bool mbExecute = true;
        /// <summary>
        /// A null or empty name means there is nothing to play: Execute returns and StateChanged
        /// disables the button.
        /// </summary>
        string m_macroname;

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return mbExecute;
        }

        /// <summary>
        /// Does nothing without document data or when the Verify check that the mode is not
        /// Playback fails.
        /// </summary>
        public void Execute(object parameter)
        {
            UIDocData docData;
            docData = UiServices.Instance().GetDocData();
            if (docData == null)
                return;

            if (!Autodesk.AutoCAD.Internal.DebugUtil.Verify(docData.Mode != RecordingMode.Playback))
                return;

            // The macro name comes from the item passed as the parameter, not from this instance.
            // The cast throws if the parameter is some other type.
            PlaybackButtonItem item = (PlaybackButtonItem)parameter;
            if (string.IsNullOrEmpty(item.m_macroname))
                return;

            Autodesk.AutoCAD.ApplicationServices.Document dpbdoc;
            dpbdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (dpbdoc != null)
            {
                //make sure palette does not take the keyboard focus during playback

                if (Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet != null)
                {
                    Autodesk.AutoCAD.Ribbon.RibbonServices.RibbonPaletteSet.KeepFocus = false;
                }

                // The trailing newline submits the macro name at the command line, so the macro
                // runs like a typed command. It goes through the logging helper with echo on.
                RibbonItemCmdHelper.RibbonItemSendStringToExecute(dpbdoc, item.m_macroname + "\n",
                            true /*activate*/, false /*wrapUpInactiveDoc*/, true /*echoCommand*/);
            }
        }

        private void SetCanExecute(bool bExecute)
        {
            if (mbExecute == bExecute)
                return;
            mbExecute = bExecute;

            if (CanExecuteChanged != null)
                CanExecuteChanged(this, new EventArgs());
        }

        protected override void OnInitialized(object sender, EventArgs e)
        {
            base.OnInitialized(sender, e);

            // Uses horizontal orientation, unlike the record button's vertical layout.
            Text = LocalResources.RIBBONBUTTON_DISPLAYNAME_PLAY;
            ShowText = true;
            Orientation = System.Windows.Controls.Orientation.Horizontal;
        }

        public PlaybackButtonItem()
        {
            ToolTip = SeldaNorUtil.GetToolTip("playbackToolTip");
            CommandHandler = this;

            // Starts from the most recent MRU action. When none is found (null), IsEnabled is left
            // as it is, and the next state change decides.
            m_macroname = SeldaNorUtil.FindLatestActionInMRU();
            if (m_macroname != null)
            {
                IsEnabled = true;
            }

            RibbonItemFactory.m_playbackItem = this;
        }

        /// <summary>
        /// Combo-box changes carry the new macro name in MoreInfo, and a non-string value makes the
        /// name null. Selection and user-input events are ignored.
        /// </summary>
        protected override void m_uiServices_StateChanged(System.Object sender, UiStateChangeEventArgs ea)
        {
            if(ea.Id == StateChangeEvent.SelectedNodeChanged || ea.Id == StateChangeEvent.UserInputButtonChanged)
                return;

            if (ea.Id == StateChangeEvent.ComboBoxSelectionChanged)
            {
                m_macroname = ea.MoreInfo as string;
            }

            // Enablement combines the name and the mode. With a name, Idle enables only when
            // document data exists, Playback always disables, and Recording keeps the name-based
            // value. Example: with a name set but no document data, the mode defaults to Idle with
            // null data, so the button is disabled.
            IsEnabled = !string.IsNullOrEmpty(m_macroname);

            RecordingMode mode = RecordingMode.Idle;

            UIDocData docData;
            docData = UiServices.Instance().GetDocData();
            if (docData != null)
            {
                mode = docData.Mode;
            }

            switch (mode)
            {
                case RecordingMode.Idle:
                    IsEnabled = IsEnabled && docData != null;
                    break;
                case RecordingMode.Playback:
                    IsEnabled = false;
                    break;
                case RecordingMode.Recording:
                    IsEnabled = IsEnabled;
                    break;
                default:
                    break;
            }
        }
    }

    /// <summary>
    /// A toggle that marks a recorded step to pause for user input. During recording it issues
    /// ACTUSERINPUT; otherwise it triggers the "request input" context-menu item of the selected
    /// tree node.
    /// </summary>
    public class UserInputButtonItem : MrToggleRibbonButton, System.Windows.Input.ICommand
    {
        private bool mbExecute = true;

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return mbExecute;
        }

        /// <summary>
        /// Needs recorder document data and a selected tree node, even while recording. Without
        /// either it returns before doing anything.
        /// </summary>
        public void Execute(object parameter)
        {
            Autodesk.AutoCAD.MacroRecorder.IDocumentData docData;
            docData = Autodesk.AutoCAD.MacroRecorder.RecorderServices.Instance().GetDocumentData();
            if (docData == null)
                return;

            IUiNode node = null;
            UIDocData uiDocdata;
            uiDocdata = UiServices.Instance().GetDocData();
            if (uiDocdata != null && uiDocdata.DisplayState != null)
            {
                node = uiDocdata.DisplayState.SelectedNode;
            }
            if (node == null)
                return;

            if (docData.MacroRecorder.IsRecording)
            {
                // Checks the toggle at once while recording; StateChanged later re-syncs IsChecked
                // with the recorder's PauseNextRecordedNode.
                if (!IsChecked)
                {
                    IsChecked = true;
                }

                Autodesk.AutoCAD.ApplicationServices.Document dpbdoc;
                dpbdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                if (dpbdoc != null)
                {
                    // Moves focus to the main frame first, then queues the transparent
                    // '_ACTUSERINPUT so it can run during the recording.
                    SeldaNorUtil.SetFocusToAcadMainFrame();
                    RibbonItemCmdHelper.RibbonItemSendStringToExecute(dpbdoc, "'_ACTUSERINPUT\n",
                        true /*activate*/, false /*wrapUpInactiveDoc*/, true /*echoCommand*/);
                }
            }
            else
            {
                // Outside recording, the node must allow user input. A context menu is then
                // populated from the node, and the item matching the "itemRequestInput" resource
                // is clicked through a routed Click event, which runs the handlers attached to
                // that menu item.
                if (!node.CanRequestUserInput)
                    return;

                ContextMenu contextmenu = new ContextMenu();
                MenuItem menuitem = null;
                node.PopulateContextMenu(ref contextmenu);
                menuitem = SeldaNorUtil.FindContextMenuItem(contextmenu, Module.Resources["itemRequestInput"] as MenuItem);
                if ( !Autodesk.AutoCAD.Internal.DebugUtil.Verify(menuitem != null, "Can't find related context menu item."))
                {
                    return;
                }
                menuitem.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, menuitem));
                // Outside recording the toggle does not stay checked; it is cleared after the
                // click.
                IsChecked = false;
            }
        }

        private void SetCanExecute(bool bExecute)
        {
            if (mbExecute == bExecute)
                return;
            mbExecute = bExecute;

            if (CanExecuteChanged != null)
                CanExecuteChanged(this, new EventArgs());
        }

        public UserInputButtonItem()
        {
            // Stays disabled until a StateChanged event enables it.
            IsEnabled = false; // disable userinput item by default
            ToolTip = SeldaNorUtil.GetToolTip("userInputToolTip");
            CommandHandler = this;

            RibbonItemFactory.m_userInputItem = this;
        }

        /// <summary>
        /// Without recorder document data the event is ignored. Without UI document data the mode
        /// is treated as Idle.
        /// </summary>
        protected override void m_uiServices_StateChanged(System.Object sender, UiStateChangeEventArgs ea)
        {
            RecordingMode mode = RecordingMode.Idle;

            UIDocData uiDocData;
            uiDocData = UiServices.Instance().GetDocData();
            Autodesk.AutoCAD.MacroRecorder.IDocumentData acadDocData;
            acadDocData = Autodesk.AutoCAD.MacroRecorder.RecorderServices.Instance().GetDocumentData();
            if (acadDocData == null)
                return;
            Autodesk.AutoCAD.MacroRecorder.IRecorder recorder;
            recorder = acadDocData.MacroRecorder;

            if (uiDocData != null)
            {
                mode = uiDocData.Mode;
            }

            if (m_mode != mode)
            {
                m_mode = mode;
            }

            // Playback disables the button. Recording enables it unless the recorder's active node
            // is an IMacroNode, and on UserInputButtonChanged copies PauseNextRecordedNode into
            // IsChecked.
            switch (m_mode)
            {
                case RecordingMode.Playback:
                    IsEnabled = false;
                    break;
                case RecordingMode.Recording:
                    if (recorder.ActiveNode is Autodesk.AutoCAD.MacroRecorder.IMacroNode)
                        IsEnabled = false;
                    else
                        IsEnabled = true;

                    if (ea.Id == StateChangeEvent.UserInputButtonChanged)
                    {
                        IsChecked = recorder.PauseNextRecordedNode;
                    }
                    break;

                // For Idle and any other mode, a collapsed tree panel disables the button.
                // Otherwise SelectedNodeChanged and Reset set enablement from the selected node (a
                // null node disables). Combo-box changes return with no change,
                // UserInputButtonChanged syncs the check, and any other event leaves the state as
                // it was.
                default: //idle and track workflow (better not to show userinput button)
                    if (!UiServices.Instance().IsTreePanelExpanded)
                    {
                        IsEnabled = false;
                        break;
                    }
      
                    IUiNode node = null;
                    if (uiDocData != null && uiDocData.DisplayState != null)
                    {
                        node = uiDocData.DisplayState.SelectedNode;
                    }

                    if (ea.Id == StateChangeEvent.SelectedNodeChanged || ea.Id == StateChangeEvent.Reset)
                    {
                        if (node == null)
                        {
                            IsEnabled = false;
                        }
                        else
                        {
                            IsEnabled = node.CanRequestUserInput;
                        }
                    }
                    else if (ea.Id == StateChangeEvent.ComboBoxSelectionChanged)
                    {
                        return;
                    }
                    else if (ea.Id == StateChangeEvent.UserInputButtonChanged)
                    {
                        IsChecked = recorder.PauseNextRecordedNode;
                    }
                    break;
            }
        }
    }

    /// <summary>
    /// Inserts a user message. During recording it issues '_ACTUSERMESSAGE; otherwise it clicks the
    /// selected node's "itemInsertMessage" context-menu item.
    /// </summary>
    public class UserMessageButtonItem : MrRibbonButton, System.Windows.Input.ICommand
    {
        private bool mbExecute = true;

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return mbExecute;
        }

        public void Execute(object parameter)
        {
            Autodesk.AutoCAD.MacroRecorder.IDocumentData docData;
            docData = Autodesk.AutoCAD.MacroRecorder.RecorderServices.Instance().GetDocumentData();
            if (docData == null)
                return;

            // Unlike the user-input button, the recording branch needs no selected node and does
            // not move focus first.
            if (docData.MacroRecorder.IsRecording)
            {
                Autodesk.AutoCAD.ApplicationServices.Document dpbdoc;
                dpbdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                if (dpbdoc != null)
                {
                    RibbonItemCmdHelper.RibbonItemSendStringToExecute(dpbdoc, "'_ACTUSERMESSAGE\n",
                        true /*activate*/, false /*wrapUpInactiveDoc*/, true /*echoCommand*/);
                }
            }
            else
            {
                // Requires only a selected node. Unlike the base-point and user-input buttons, it
                // does not check a node capability before clicking the menu item.
                IUiNode node = null;
                UIDocData uiDocData;
                uiDocData = UiServices.Instance().GetDocData();
                if (uiDocData != null && uiDocData.DisplayState != null)
                {
                    node = uiDocData.DisplayState.SelectedNode;
                }
                if (node == null)
                    return;

                ContextMenu contextmenu = new ContextMenu();
                MenuItem menuitem = null;
                node.PopulateContextMenu(ref contextmenu);
                menuitem = SeldaNorUtil.FindContextMenuItem(contextmenu, Module.Resources["itemInsertMessage"] as MenuItem);
                if ( !Autodesk.AutoCAD.Internal.DebugUtil.Verify(menuitem != null, "Can't find related context menu item."))
                {
                    return;
                }
                menuitem.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, menuitem));
            }
        }

        private void SetCanExecute(bool bExecute)
        {
            if (mbExecute == bExecute)
                return;
            mbExecute = bExecute;

            if (CanExecuteChanged != null)
                CanExecuteChanged(this, new EventArgs());
        }

        public UserMessageButtonItem()
        {
            IsEnabled = false; // disable usermessage item by default
            ToolTip = SeldaNorUtil.GetToolTip("userMessageToolTip");
            CommandHandler = this;

            RibbonItemFactory.m_userMessageItem = this;
        }

        /// <summary>
        /// Ignores UserInputButtonChanged. Unlike the user-input and base-point buttons, missing UI
        /// document data ends the handler instead of defaulting to Idle.
        /// </summary>
        protected override void m_uiServices_StateChanged(System.Object sender, UiStateChangeEventArgs ea)
        {
            if(ea.Id == StateChangeEvent.UserInputButtonChanged)
                return;

            RecordingMode mode = RecordingMode.Idle;

            UIDocData uiDocData;
            uiDocData = UiServices.Instance().GetDocData();
            if (uiDocData == null)
                return;

            mode = uiDocData.Mode;

            if (m_mode != mode)
            {
                m_mode = mode;
            }

            // Playback disables and Recording always enables. Otherwise, a collapsed tree panel or
            // no selected node disables the button. With a node, only SelectedNodeChanged or Reset
            // refresh enablement from CanInsertUserMessage, and other events keep the current
            // value.
            switch (m_mode)
            {
                case RecordingMode.Playback:
                    IsEnabled = false;
                    break;
                case RecordingMode.Recording:
                    IsEnabled = true;
                    break;
                default: //idle and track workflow
                    if (!UiServices.Instance().IsTreePanelExpanded)
                    {
                        IsEnabled = false;
                        break;
                    }
                    IUiNode node = null;
                    if (uiDocData.DisplayState != null)
                    {
                        node = uiDocData.DisplayState.SelectedNode;
                    }
                    if (node == null)
                    {
                        IsEnabled = false;
                    }
                    else
                    {
                        if (ea.Id == StateChangeEvent.SelectedNodeChanged || ea.Id == StateChangeEvent.Reset)
                            IsEnabled = node.CanInsertUserMessage;
                    }
                    break;
            }
        }
    }

    /// <summary>
    /// Inserts a base point. While recording it queues _ACTBASEPOINT; otherwise it clicks the
    /// selected node's "itemInsertBasePoint" menu item when the node allows it.
    /// </summary>
    public class BasePointButtonItem : MrRibbonButton, System.Windows.Input.ICommand
    {
        private bool mbExecute = true;

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return mbExecute;
        }

        public void Execute(object parameter)
        {
            Autodesk.AutoCAD.MacroRecorder.IDocumentData docData;
            docData = Autodesk.AutoCAD.MacroRecorder.RecorderServices.Instance().GetDocumentData();
            if (docData == null)
                return;

            if (docData.MacroRecorder.IsRecording)
            {
                Autodesk.AutoCAD.ApplicationServices.Document dpbdoc;
                dpbdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
                if (dpbdoc != null)
                {
                    SeldaNorUtil.SetFocusToAcadMainFrame();
                    // Has no leading apostrophe, so ACTBASEPOINT is not queued as a transparent
                    // command, unlike the stop, user-input and user-message strings.
                    RibbonItemCmdHelper.RibbonItemSendStringToExecute(dpbdoc, "_ACTBASEPOINT\n",
                        true /*activate*/, false /*wrapUpInactiveDoc*/, true /*echoCommand*/);
                }
            }
            else
            {
                IUiNode node = null;
                UIDocData uiDocData;
                uiDocData = UiServices.Instance().GetDocData();
                if (uiDocData != null && uiDocData.DisplayState != null)
                {
                    node = uiDocData.DisplayState.SelectedNode;
                }
                if (node == null)
                    return;

                // Returns when the node cannot take a base point, before any context menu is
                // built.
                if (!node.CanInsertBasePoint)
                    return;

                ContextMenu contextmenu = new ContextMenu();
                MenuItem menuitem = null;
                node.PopulateContextMenu(ref contextmenu);
                menuitem = SeldaNorUtil.FindContextMenuItem(contextmenu, Module.Resources["itemInsertBasePoint"] as MenuItem);
                if ( !Autodesk.AutoCAD.Internal.DebugUtil.Verify(menuitem != null, "Can't find related context menu item."))
                {
                    return;
                }
                menuitem.RaiseEvent(new RoutedEventArgs(MenuItem.ClickEvent, menuitem));
            }
        }

        private void SetCanExecute(bool bExecute)
        {
            if (mbExecute == bExecute)
                return;
            mbExecute = bExecute;

            if (CanExecuteChanged != null)
                CanExecuteChanged(this, new EventArgs());
        }

        public BasePointButtonItem()
        {
            IsEnabled = false; // disable basepoint item by default
            ToolTip = SeldaNorUtil.GetToolTip("basePointToolTip");
            CommandHandler = this;

            RibbonItemFactory.m_basePointItem = this;
        }

        protected override void m_uiServices_StateChanged(System.Object sender, UiStateChangeEventArgs ea)
        {
            RecordingMode mode = RecordingMode.Idle;

            UIDocData uiDocData;
            uiDocData = UiServices.Instance().GetDocData();
            Autodesk.AutoCAD.MacroRecorder.IDocumentData acadDocData;
            acadDocData = Autodesk.AutoCAD.MacroRecorder.RecorderServices.Instance().GetDocumentData();
            if (acadDocData == null)
                return;
            Autodesk.AutoCAD.MacroRecorder.IRecorder recorder;
            recorder = acadDocData.MacroRecorder;

            if (uiDocData != null)
            {
                mode = uiDocData.Mode;
            }

            if (m_mode != mode)
            {
                m_mode = mode;
            }

            // Playback disables the button; Recording enables it only when the recorder's active
            // node is an IMacroBaseNode.
            switch (m_mode)
            {
                case RecordingMode.Playback:
                    IsEnabled = false;
                    break;

                case RecordingMode.Recording:
                    if(recorder.ActiveNode is Autodesk.AutoCAD.MacroRecorder.IMacroBaseNode)
                        IsEnabled = true;
                    else
                        IsEnabled = false;

                    break;

                default: //idle and track workflow (better not to show basepoint button)
                    // A collapsed tree panel disables the button. Otherwise enablement follows the
                    // selected node's CanInsertBasePoint on every event, and a null node disables
                    // it. The user-message button, by contrast, refreshes only on selection or
                    // reset.
                    if (!UiServices.Instance().IsTreePanelExpanded)
                    {
                        IsEnabled = false;
                        break;
                    }

                    IUiNode node = null;
                    if (uiDocData != null && uiDocData.DisplayState != null)
                    {
                        node = uiDocData.DisplayState.SelectedNode;
                    }

                    if (node == null)
                    {
                        IsEnabled = false;
                    }
                    else
                    {
                        IsEnabled = node.CanInsertBasePoint;
                    }
                    break;
            }
        }
    }

    /// <summary>
    /// Opens the macro manager by queuing the transparent '_ACTMANAGER. It does not override the
    /// state handler, so recording-mode changes do not alter it.
    /// </summary>
    public class ManageMacrosButtonItem : MrRibbonButton, System.Windows.Input.ICommand
    {
        private bool mbExecute = true;

        public event EventHandler CanExecuteChanged;

        public bool CanExecute(object parameter)
        {
            return mbExecute;
        }

        /// <summary>
        /// Works in any recording mode; only an active document is required.
        /// </summary>
        public void Execute(object parameter)
        {
            Autodesk.AutoCAD.ApplicationServices.Document dpbdoc;
            dpbdoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (dpbdoc != null)
            {
                RibbonItemCmdHelper.RibbonItemSendStringToExecute(dpbdoc, "'_ACTMANAGER\n",
                    true /*activate*/, false /*wrapUpInactiveDoc*/, true /*echoCommand*/);
            }
        }

        private void SetCanExecute(bool bExecute)
        {
            if (mbExecute == bExecute)
                return;
            mbExecute = bExecute;

            if (CanExecuteChanged != null)
                CanExecuteChanged(this, new EventArgs());
        }

        public ManageMacrosButtonItem()
        {
            ToolTip = SeldaNorUtil.GetToolTip("manageMacrosToolTip");
            CommandHandler = this;

            RibbonItemFactory.m_manageMacrosItem = this;
        }
    }
}

/*
 * Keeps the macro recorder's UI in step with the recorder and with AutoCAD. A single lazily
 * created instance hooks recorder events (documents, node changes, recorder state, macro
 * collection and MRU list) and application events (system variables, idle, quit). It turns them
 * into four transitions: StartRecording, EndRecording, StartPlayback and EndPlayback. Each
 * document gets a UIDocData, created on first request, that holds its record and play display
 * states. Display states of idle macros live in one shared collection keyed by macro name, with a
 * Current entry. Switches of the shown state go through SetDisplayState, which refreshes the state
 * and raises StateChanged with Reset.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Internal;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    internal class UiServices : IDisposable
    {
        /// <summary>
        /// The single shared instance; it stays null until Instance() succeeds.
        /// </summary>
        static UiServices m_uiServices = null;
        RecorderServices m_recServices;
        /// <summary>
        /// Per-document UI data, filled on demand by GetDocData and pruned when the recorder
        /// reports a document destroyed.
        /// </summary>
        readonly Dictionary<Document, UIDocData> m_docDataColl = new Dictionary<Document, UIDocData>();
        /// <summary>
        /// Display states for macros that are not recording or playing, keyed by macro name; its
        /// Current entry is what an idle document shows.
        /// </summary>
        readonly UiDisplayStateCollection m_idleDisplayStates = new UiDisplayStateCollection();
        /// <summary>
        /// Starts at the NullState sentinel, so CurrentMacro can compare against it instead of
        /// checking for null.
        /// </summary>
        UIDisplayState m_currentDisplayState = UIDisplayState.NullState;
        static UiNodeMap m_nodeTypeMap = new UiNodeMap();

        /******************************************************************************/
        /*                                 Events                                     */
        /******************************************************************************/
        public event Autodesk.AutoCAD.MacroRecorderUi.UiStateChangeEventHandler StateChanged;
        public event Autodesk.AutoCAD.MacroRecorder.MacroMRUListEventHandler MacroMRUListChanged;
        public event Autodesk.AutoCAD.MacroRecorder.MacroNameCollectionEventHandler MacroNameCollectionChanged;

        bool m_IsTreePanelExpanded;
        /// <summary>
        /// Kept so that the unhook step detaches from the same ribbon tab the hook step attached
        /// to.
        /// </summary>
        private Autodesk.Windows.RibbonPanel panel;
        RecorderTreeView m_treeview;
        static bool m_bShowAllNodes;
        /// <summary>
        /// Show-all-nodes is on only when the SHOWALLNODES environment variable is exactly "1"; if
        /// it is unset or has any other value, it stays false.
        /// </summary>
        static UiServices()
        {
            m_uiServices = null;
            m_nodeTypeMap = new UiNodeMap();
            m_bShowAllNodes = false;
            m_bShowAllNodes = Environment.GetEnvironmentVariable("SHOWALLNODES") == "1";
        }

        UiServices()
        {
            // The as-cast yields null if the recorder instance is not this concrete type; the
            // constructor then returns early and no handler is hooked.
            m_recServices = RecorderServices.Instance() as Autodesk.AutoCAD.MacroRecorder.RecorderServices;
            if (!DebugUtil.Verify(m_recServices != null))
            {
                return;
            }
            m_recServices.CurrentDocumentChanged += new CurrentDocumentChangedEventHandler(recServices_CurrentDocumentChanged);
            m_recServices.NodeModified += new NodeModifiedEventHandler(recServices_NodeModified);
            m_recServices.RecorderStateChanged += new RecorderStateChangedEventHandler(recServices_RecorderStateChanged);
            m_recServices.Macros.MacroCollectionModified += new MacroNameCollectionEventHandler(recServices_MacroCollectionModified);
            m_recServices.Macros.MacroMRUListModified += new MacroMRUListEventHandler(Macros_MacroMRUListModified);
            Application.SystemVariableChanged += new Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventHandler(Application_SystemVariableChanged);
            Application.Idle += new EventHandler(Application_Idle);
            Application.BeginQuit += new Autodesk.AutoCAD.ApplicationServices.BeginQuitEventHandler(Application_BeginQuit);
            Application.QuitAborted += new EventHandler(Application_QuitAborted);
            HookRecorderPanelVisibleChangedEvent();
        }
        /// <summary>
        /// Returns null without creating anything when recorder services are missing or the ribbon
        /// factory reports AcMr as not loaded, so every caller must handle a null result. After the
        /// first success, later calls return the same object.
        /// </summary>
        public static UiServices Instance()
        {
            if (RecorderServices.Instance() == null)
            {
                return null;
            }
            if (RibbonItemFactory.IsAcMrLoaded == false)
            {
                return null;
            }
            if (m_uiServices == null)
            {
                m_uiServices = new UiServices();
            }

            return m_uiServices;
        }

        internal bool ShowAllNodes
        {
            get { return m_bShowAllNodes; }
        }

        public RecorderServices RecorderServices
        {
            get { return m_recServices; }
            set { m_recServices = value; }
        }
        /// <summary>
        /// Each handler is removed with a new delegate instance; this still works because delegate
        /// equality compares target and method, not the delegate object.
        /// </summary>
        public void Dispose()
        {
            m_recServices.CurrentDocumentChanged -= new CurrentDocumentChangedEventHandler(recServices_CurrentDocumentChanged);
            m_recServices.NodeModified -= new NodeModifiedEventHandler(recServices_NodeModified);
            m_recServices.RecorderStateChanged -= new RecorderStateChangedEventHandler(recServices_RecorderStateChanged);
            m_recServices.Macros.MacroCollectionModified -= new MacroNameCollectionEventHandler(recServices_MacroCollectionModified);
            Application.SystemVariableChanged -= new Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventHandler(Application_SystemVariableChanged);
            Application.Idle -= new EventHandler(Application_Idle);
            Application.BeginQuit -= new Autodesk.AutoCAD.ApplicationServices.BeginQuitEventHandler(Application_BeginQuit);
            Application.QuitAborted -= new EventHandler(Application_QuitAborted);
            UnhookRecorderPanelVisibleChangedEvent();
        }
        public UIDocData GetDocData()
        {
            return GetDocData(Application.DocumentManager.MdiActiveDocument);
        }

        /// <summary>
        /// Returns null for a null document, for example when there is no active MDI document;
        /// otherwise it creates and stores the entry on first use, so later calls for the same
        /// document return the same object.
        /// </summary>
        public UIDocData GetDocData(Document doc)
        {
            if (doc == null)
            {
                return null;
            }

            UIDocData docData = null;

            if (m_docDataColl.TryGetValue(doc, out docData) == false)
            {
                docData = new UIDocData(doc);
                // The indexer overwrites an existing key instead of throwing ArgumentException as
                // Add would.
                m_docDataColl[doc] = docData; // don't use Add
            }

            return docData;
        }

        public INode CurrentMacro
        {
            get
            {
                // With the NullState sentinel there is no macro node to read, so the property
                // returns null.
                if (m_currentDisplayState != UIDisplayState.NullState)
                {
                    return m_currentDisplayState.UiMacroNode.INode;
                }
                return null;
            }
        }
        internal UIDisplayState CurrentIdleDisplayState
        {
            get { return m_idleDisplayStates.Current; }
        }
        internal UIDisplayState GetDisplayState(Autodesk.AutoCAD.ApplicationServices.Document doc)
        {
            UIDocData docData = GetDocData(doc);
            if (docData != null)
            {
                return docData.DisplayState;
            }
            else
            {
                // A null document has no UIDocData, so the idle collection's Current state is used
                // instead.
                return CurrentIdleDisplayState;
            }
        }
        public UIDisplayState GetCurrentDisplayState()
        {
            return GetDisplayState(Application.DocumentManager.MdiActiveDocument);
        }
        public static UiNodeMap NodeMap
        {
            get { return m_nodeTypeMap; }
        }

        public bool IsTreePanelExpanded
        {
            get { return m_IsTreePanelExpanded; }
            set { m_IsTreePanelExpanded = value; }
        }

        public RecorderTreeView TreePanel
        {
            get {return m_treeview;}
            set { m_treeview = value; }
        }

        bool m_bIsQuitting;
        /******************************************************************************/
        /*                                 Event Methods                              */
        /******************************************************************************/
        internal virtual void FireStateChanged(StateChangeEvent eId)
        {
            // Only this overload checks the quit flag; SetDisplayState and FireSelectedNodeChanged
            // call the args overload directly.
            if (m_bIsQuitting)
            {
                return; // Don't fire state changed when we're quitting AutoCAD
            }
            // The current state is passed as both the new and the old state, because the event
            // reports a change without switching the display state.
            UiStateChangeEventArgs ea = new UiStateChangeEventArgs(eId, m_currentDisplayState, m_currentDisplayState);
            FireStateChanged(ea);
        }

        internal virtual void FireStateChanged(UiStateChangeEventArgs ea)
        {
            if (StateChanged != null)
            {
                StateChanged(this, ea);
            }
        }

        internal void FireSelectedNodeChanged(IUiNode node)
        {
            // The selected node travels in the event args, and the display state stays unchanged
            // on both sides.
            UiStateChangeEventArgs ea = new UiStateChangeEventArgs(
                StateChangeEvent.SelectedNodeChanged,
                m_currentDisplayState,
                m_currentDisplayState,
                node
            );
            FireStateChanged(ea);
        }

        internal void recServices_CurrentDocumentChanged(object services, DocumentEventArgs ea)
        {
            switch (ea.Id)
            {
                case DocumentEventArgs.EventId.DocumentDestroyed:
                    {
                        // Drops the destroyed document's UI data so it does not outlive the
                        // document, then resets the panel animation to Idle.
                        m_docDataColl.Remove(ea.docData.Doc);
                        SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Idle);
                        break;
                    }
                case DocumentEventArgs.EventId.DocumentCreated:
                    {
                        // GetDisplayState goes through GetDocData, which creates the new
                        // document's UIDocData, so the lookup on the next line finds it.
                        SetDisplayState(GetDisplayState(ea.docData.Doc));
                        UIDocData docData = GetDocData(ea.docData.Doc);
                        if (docData != null)
                        {
                            SeldaNorUtil.StartRecorderPanelAnimation(docData.Mode);
                        }
                    }
                    break;
                case DocumentEventArgs.EventId.DocumentActivated:
                    {
                        SetDisplayState(GetDisplayState(ea.docData.Doc));
                        UIDocData docDataActivated = GetDocData(ea.docData.Doc);
                        if (docDataActivated != null)
                        {
                            // The animation is reset to Idle before it is started for the
                            // activated document's mode, so the panel always passes through Idle
                            // when documents switch.
                            SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Idle);
                            SeldaNorUtil.StartRecorderPanelAnimation(docDataActivated.Mode);
                        }
                    }
                    break;
                default:
                    break;
            }
        }

        internal void recServices_NodeModified(object senderNode, NodeModifiedEventArgs ea)
        {
            if (!DebugUtil.Verify(senderNode is INode || senderNode is IMacroManager))
            {
                return;
            }

            // Only top-level macro nodes (no Parent) drive playback, and only when the sender is
            // also a macro node. Nested macro nodes and other event ids are ignored.
            if (senderNode is IMacroNode && ea.Node is IMacroNode)
            {
                IMacroNode newMacroNode = ea.Node as IMacroNode;
                if (newMacroNode != null && newMacroNode.Parent == null)
                {
                    if (ea.Id == NodeModifiedEventArgs.EventId.MacroStarted)
                    {
                        StartPlayback(newMacroNode);
                    }
                    else if (ea.Id == NodeModifiedEventArgs.EventId.MacroEnded)
                    {
                        EndPlayback(ea.Node as IMacroNode);
                    }
                }
            }
        }

        /// <summary>
        /// Handler for recorder state change event. Switches to the appropriate macro node
        /// and updates the AutoCAD UI display.
        /// </summary>
        /// <param name="senderRecorder">Recorder object that fired the event</param>
        /// <param name="ea">Event args</param>
        internal void recServices_RecorderStateChanged(object senderRecorder, EventArgs ea)
        {
            // The recorder's root node for the current document is the macro being recorded. The
            // UI document's Mode chooses the branch, so Idle and Playback both end recording.
            IMacroNode newMacroNode = m_recServices.GetDocumentData().MacroRecorder.RootNode as IMacroNode;
            if (GetDocData().Mode == RecordingMode.Recording)
            {
                StartRecording(newMacroNode);
            }
            else
            {
                EndRecording(newMacroNode);
            }
        }

        void Macros_MacroMRUListModified(object macroMgr, MacroMRUListEventArgs ea)
        {
            if (MacroMRUListChanged != null)
            {
                MacroMRUListChanged(macroMgr, ea);
            }
        }

        internal void recServices_MacroCollectionModified(object macroMgr, MacroProxyModifiedEventArgs ea)
        {
            // Subscribers are notified before the args are checked.
            if (MacroNameCollectionChanged != null)
            {
                MacroNameCollectionChanged(macroMgr, ea);
            }
            if (!DebugUtil.Verify(ea != null))
            {
                return;
            }
            if (ea.Id == MacroProxyModifiedEventArgs.EventId.MacroMRUListCleared)
            {
                // Clearing the MRU list discards every idle display state, but the shown display
                // state is not switched here.
                m_idleDisplayStates.Clear();
            }
            else
            {
                if (!DebugUtil.Verify(ea.Proxy != null))
                {
                    return;
                }
                UIDisplayState curState = GetCurrentDisplayState();
                MacroProxy macroProxy = ea.Proxy;
                // The proxy's Name at the time of the event is the key used to look up and remove
                // its idle state.
                string oldName = macroProxy.Name;
                if (ea.Id == MacroProxyModifiedEventArgs.EventId.MacroRenamed || ea.Id == MacroProxyModifiedEventArgs.EventId.MacroDeleted)
                {
                    UIDisplayState delState = null;
                    if (m_idleDisplayStates.TryGetValue(oldName, out delState))
                    {
                        m_idleDisplayStates.Remove(oldName);
                    }
                    // delState stays null when no idle state was stored under that name.
                    if (curState == delState) // if current state was deleted than newest used macro state will become current one
                    {
                        if (m_recServices.Macros.MRUList.Count < 2)
                        {
                            SetDisplayState(UIDisplayState.NullState);
                            return;
                        }
                        // Takes the second MRU entry. For example, with MRU list [A, B, C] the
                        // code looks up B's idle state, and uses NullState if B has none. With
                        // fewer than two entries it shows NullState instead.
                        string newStateName = m_recServices.Macros.MRUList[1];
                        UIDisplayState newState = null;
                        if (m_idleDisplayStates.TryGetValue(newStateName, out newState) == false)
                        {
                            newState = UIDisplayState.NullState;
                        }
                        SetDisplayState(newState);
                    }
                }
                else if (ea.Id == MacroProxyModifiedEventArgs.EventId.MacroProxyAttached)
                {
                    UIDisplayState state = null;
                    string oldMacroName = null;
                    // Any state already stored under the proxy's name is dropped first. If the
                    // search below finds no state holding this proxy, the name is left with no
                    // state.
                    if (m_idleDisplayStates.TryGetValue(oldName, out state))
                    {
                        m_idleDisplayStates.Remove(oldName);
                    }
                    Dictionary<string, UIDisplayState>.Enumerator enumtr = m_idleDisplayStates.GetEnumerator();
                    while (enumtr.MoveNext())
                    {
                        // Looks for the idle state whose macro node is this same proxy object.
                        // Example: a state stored under "Macro1" whose node is the proxy now named
                        // "Draw" is moved to the key "Draw" and shown.
                        if (enumtr.Current.Value.UiMacroNode.INode == macroProxy)
                        {
                            oldMacroName = enumtr.Current.Key;
                            state = enumtr.Current.Value;
                            // The loop breaks before the collection is modified, so the enumerator
                            // is never advanced after a Remove.
                            break;
                        }
                    }
                    if (oldMacroName != null)
                    {
                        m_idleDisplayStates.Remove(oldMacroName);
                        m_idleDisplayStates[oldName] = state;
                        SetDisplayState(state);
                    }
                }
            }
        }

        /// <summary>
        /// Update the recorder tree if the value of a key system variable, such as
        /// LUNIT, has changed.
        /// </summary>
        /// <param name="sender">The object that fired the event</param>
        /// <param name="e">Event args</param>
        internal void Application_SystemVariableChanged(object sender, Autodesk.AutoCAD.ApplicationServices.SystemVariableChangedEventArgs e)
        {
            // Only real changes are handled. Each case below re-reads the variable, compares it as
            // a string with the value cached in the document's UnitVars, and refreshes the shown
            // state only when it differs.
            if (!e.Changed)
            {
                return;
            }
            UIDocData docData = GetDocData();
            if (docData == null)
            {
                return;
            }

            // Upper-casing makes the match case-insensitive; variables not listed are ignored.
            switch (e.Name.ToUpper())
            {
                case "ANGBASE":
                    {
                        string angBase = Application.GetSystemVariable("ANGBASE").ToString();
                        if (angBase != docData.UnitVars.AngBase)
                        {
                            docData.UnitVars.AngBase = angBase;
                            m_currentDisplayState.Update();
                        }
                    }
                    break;

                case "LUNITS":
                    {
                        string lUnits = Application.GetSystemVariable("LUNITS").ToString();
                        if (lUnits != docData.UnitVars.LUnits)
                        {
                            docData.UnitVars.LUnits = lUnits;
                            m_currentDisplayState.Update();
                        }
                    }
                    break;
                case "LUPREC":
                    {
                        string luPrec = Application.GetSystemVariable("LUPREC").ToString();
                        if (luPrec != docData.UnitVars.LuPrec)
                        {
                            docData.UnitVars.LuPrec = luPrec;
                            m_currentDisplayState.Update();
                        }
                    }
                    break;

                case "AUNITS":
                    {
                        string aUnits = Application.GetSystemVariable("AUNITS").ToString();
                        if (aUnits != docData.UnitVars.AUnits)
                        {
                            docData.UnitVars.AUnits = aUnits;
                            m_currentDisplayState.Update();
                        }
                    }
                    break;
                case "AUPREC":
                    {
                        string auPrec = Application.GetSystemVariable("AUPREC").ToString();
                        if (auPrec != docData.UnitVars.AuPrec)
                        {
                            docData.UnitVars.AuPrec = auPrec;
                            m_currentDisplayState.Update();
                        }
                    }
                    break;

                case "ANGDIR":
                    {
                        string angDir = Application.GetSystemVariable("ANGDIR").ToString();
                        if (angDir != docData.UnitVars.AngDir)
                        {
                            docData.UnitVars.AngDir = angDir;
                            m_currentDisplayState.Update();
                        }
                    }
                    break;
                case "UNITMODE":
                    {
                        string unitMode = Application.GetSystemVariable("UNITMODE").ToString();
                        if (unitMode != docData.UnitVars.UnitMode)
                        {
                            docData.UnitVars.UnitMode = unitMode;
                            m_currentDisplayState.Update();
                        }
                    }
                    break;

            } // switch
        }

        internal void Application_Idle(object sender, System.EventArgs e)
        {
            // Runs on every idle tick, but refreshes the shown state only when it is marked dirty.
            SyncToCurrentDisplayState();
        }

        internal void Application_QuitAborted(object sender, System.EventArgs e)
        {
            // Clears the flag set at BeginQuit, so state-change events fire again after a
            // cancelled quit.
            m_bIsQuitting = false;
        }

        internal void Application_BeginQuit(object sender, Autodesk.AutoCAD.ApplicationServices.BeginQuitEventArgs e)
        {
            m_bIsQuitting = true;
        }

        void panel_IsVisibleChanged(object sender, System.Windows.DependencyPropertyChangedEventArgs e)
        {

        }
        internal void StartRecording(IMacroNode macroNode)
        {
            // The Recording animation starts before the mode check, so it runs even when the check
            // below returns early.
            SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Recording);
            UIDocData docData = GetDocData();
            // The document's Mode must already be Recording; the recorder state handler chose this
            // path from that same Mode.
            if (!DebugUtil.Verify(docData.Mode == RecordingMode.Recording))
            {
                return;
            }
            // Any leftover playback state is dropped, and a fresh display state is built around a
            // UI node for the new root macro.
            docData.PlayDisplayState = UIDisplayState.NullState;
            docData.RecordDisplayState = new UIDisplayState(CreateUiNode(macroNode) as UiMacroNode);
            SetDisplayState(docData.RecordDisplayState);
        }

        internal void EndRecording(IMacroNode macroNode)
        {
            SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Idle);
            string macroName = macroNode.Name;
            UIDocData docData = GetDocData();
            // The recorded state is stored under the macro name, replacing any earlier state with
            // that name, and becomes the idle Current. m_currentDisplayState still points to this
            // object, so the tree keeps showing the new macro.
            m_idleDisplayStates[macroName] = docData.RecordDisplayState;
            m_idleDisplayStates.Current = docData.RecordDisplayState;
            docData.RecordDisplayState = UIDisplayState.NullState;
            // The display state does not change here, so listeners get a Reset through the
            // overload that is silenced while quitting.
            this.FireStateChanged(StateChangeEvent.Reset);
        }

        internal void StartPlayback(IMacroNode macroNode)
        {
            SeldaNorUtil.ShowRecorderPanel(RecordingMode.Playback);
            Commands.SetCursorBitmapWhilePlayingback(true);
            SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Playback);
            string macroName = macroNode.Name;
            UIDocData docData = GetDocData();
            // During recording, playback only changes the panel and cursor; the recording display
            // state stays shown.
            if (docData.Mode != RecordingMode.Recording)
            {
                // An existing play state means playback is already shown for this document, so a
                // second MacroStarted does not replace it.
                if (docData.PlayDisplayState != UIDisplayState.NullState)
                {
                    return;
                }
                docData.RecordDisplayState = UIDisplayState.NullState;
                if (m_idleDisplayStates.ContainsKey(macroName))
                {
                    // A macro that already has an idle state gets a clone of it, built around a
                    // new UI node for the playing macro; otherwise a new state is built.
                    docData.PlayDisplayState = m_idleDisplayStates[macroName].Clone(CreateUiNode(macroNode) as UiMacroNode);
                }
                else
                {
                    docData.PlayDisplayState = new UIDisplayState(CreateUiNode(macroNode) as UiMacroNode);
                }

                SetDisplayState(docData.PlayDisplayState);
            }
        }
        internal void EndPlayback(IMacroNode macroNode)
        {
            Commands.SetCursorBitmapWhilePlayingback(false);
            // Sets the animation to Idle first. The Recording branch below then restarts the
            // Recording animation, so ending a playback inside a recording does not leave the
            // panel idle.
            SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Idle);
            UIDocData docData = GetDocData();
            // Only Playback mode restores an idle state. In Idle mode the method does nothing more
            // than the cursor and animation reset above.
            if (docData.Mode == RecordingMode.Playback)
            {
                if (docData.PlayDisplayState == UIDisplayState.NullState)
                {
                    return;
                }

                string macroName = macroNode.Name;
                if (m_idleDisplayStates.ContainsKey(macroName))
                {
                    m_idleDisplayStates.Current = m_idleDisplayStates[macroName];
                }
                else
                {
                    // With no idle state for this macro, the first state the collection enumerates
                    // becomes Current. If that value fails the null check, Current stays
                    // unchanged. With an empty collection, NullState is used.
                    if (m_idleDisplayStates.Count > 0)
                    {
                        var enumtor = m_idleDisplayStates.Values.GetEnumerator();
                        if (enumtor.MoveNext() && DebugUtil.Verify(enumtor.Current != null))
                        {
                            m_idleDisplayStates.Current = enumtor.Current;
                        }
                    }
                    else
                    {
                        m_idleDisplayStates.Current = UIDisplayState.NullState;
                    }
                }
                docData.PlayDisplayState = UIDisplayState.NullState; // Clear the old playback button state
                SetDisplayState(m_idleDisplayStates.Current);
            }
            else if (docData.Mode == RecordingMode.Recording)
            {
                SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Recording);
            }
        }
        internal IUiNode CreateUiNode(INode node)
        {
            // The static node map chooses the UI node class for the recorder node's type.
            return m_nodeTypeMap.CreateUiNode(node);
        }

        internal void SetDisplayState(INode node)
        {
            UIDisplayState state = UIDisplayState.NullState;
            UIDocData docData = GetDocData();
            // While a document records or plays, its own display state is kept and the given node
            // is ignored.
            if (docData != null && docData.Mode != RecordingMode.Idle)
            {
                state = docData.DisplayState;
            }
            else
            {
                // In Idle mode, or with no active document, a fresh idle state is built for the
                // node, which must be a macro node; otherwise the method returns without changing
                // anything.
                IMacroNode macroNode = node as IMacroNode;
                if (!DebugUtil.Verify(macroNode != null))
                {
                    return;
                }
                string name = macroNode.Name;
                if (m_idleDisplayStates.ContainsKey(name))
                {
                    // The old state for this name is disposed before it is replaced.
                    m_idleDisplayStates[name].Dispose();
                    m_idleDisplayStates.Remove(name);
                }
                m_idleDisplayStates[name] = new UIDisplayState(CreateUiNode(node) as UiMacroNode);
                state = m_idleDisplayStates[name];
            }
            SetDisplayState(state);
        }

        internal void SetDisplayState(UIDisplayState state)
        {
            UIDocData docData = GetDocData();
            // In Idle mode the idle Current is updated even when the state is already shown.
            if (docData != null && docData.Mode == RecordingMode.Idle)
            {
                m_idleDisplayStates.Current = state;
            }
            // Re-setting the same state object skips both the refresh and the event.
            if (m_currentDisplayState == state)
            {
                return;
            }
            // The args are built before the field is overwritten so they keep the previous state,
            // and Update runs before the event so handlers see the refreshed state.
            UiStateChangeEventArgs ea = new UiStateChangeEventArgs(StateChangeEvent.Reset, state, m_currentDisplayState);
            m_currentDisplayState = state;
            state.Update();
            FireStateChanged(ea);
        }

        internal void SyncToCurrentDisplayState()
        {
            UIDisplayState state = GetCurrentDisplayState();
            // State can be null here; a null or clean state is left as is.
            if (state != null && state.Dirty)
            {
                state.Update();
            }
        }

        internal void HookRecorderPanelVisibleChangedEvent()
        {
            // If the action recorder panel is not found, no tab events are hooked and the unhook
            // step does nothing.
            panel = SeldaNorUtil.GetActionRecorderPanel();
            if (panel != null)
            {
                panel.Tab.Activated += new EventHandler(Tab_Activated);
                panel.Tab.Deactivated += new EventHandler(Tab_Deactivated);
            }
        }

        internal void Tab_Deactivated(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.MacroRecorderUi.UIDocData docData = GetDocData();
            if (docData != null)
            {
                // Leaving the tab stops the animation, but only when an active document exists.
                SeldaNorUtil.StartRecorderPanelAnimation(RecordingMode.Idle);
            }
        }

        internal void Tab_Activated(object sender, EventArgs e)
        {
            Autodesk.AutoCAD.MacroRecorderUi.UIDocData docData = GetDocData();
            if (docData != null)
            {
                SeldaNorUtil.ShowRecorderPanel(docData.Mode);
                SeldaNorUtil.StartRecorderPanelAnimation(docData.Mode);

                // In Idle mode the recorder UI is locked while the ACTBASEPOINT command is active;
                // in any other case it is unlocked.
                if (docData.Mode == RecordingMode.Idle && Autodesk.AutoCAD.Internal.Utils.IsCommandActive("ACTBASEPOINT"))
                {
                    SeldaNorUtil.LockActionRecorderUi();
                }
                else
                {
                    SeldaNorUtil.UnlockActionRecorderUi();                   
                }
            }
        }

        internal void UnhookRecorderPanelVisibleChangedEvent()
        {
            if (panel != null)
            {
                panel.Tab.Activated -= new EventHandler(Tab_Activated);
                panel.Tab.Deactivated -= new EventHandler(Tab_Deactivated);
            }
        }

    }
}

namespace Autodesk.AutoCAD.Internal
{
    internal static class BuildInfo
    {
        /// <summary>
        /// Shorthand name of the AcDb DLL
        /// </summary>
        public const string DllName_AcDb = "acdb25.dll"; // Do not localize
    }
}

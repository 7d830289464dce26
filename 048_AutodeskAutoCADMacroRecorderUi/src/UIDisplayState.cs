using System;
using System.Diagnostics;

using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Runtime;
using System.Collections.Generic;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.Forms;


namespace Autodesk.AutoCAD.MacroRecorderUi
{
    /// <summary>
    /// MoreInfo stays null unless the four-argument constructor is used.
    /// </summary>
    public class UiStateChangeEventArgs : EventArgs
    {
        public StateChangeEvent Id;
        public UIDisplayState OldState, NewState;
        public object MoreInfo;

        /// <summary>
        /// The argument order is new state, then old state, while the fields are listed old then
        /// new.
        /// </summary>
        public UiStateChangeEventArgs(StateChangeEvent id, UIDisplayState newS, UIDisplayState oldS)
        {
            Id = id;
            OldState = oldS;
            NewState = newS;
            MoreInfo = null;
        }

        public UiStateChangeEventArgs(StateChangeEvent id, UIDisplayState newS, UIDisplayState oldS, object moreInfo)
        {
            Id = id;
            OldState = oldS;
            NewState = newS;
            MoreInfo = moreInfo;
        }
    }

    /// <summary>
    /// The UiMacroState saves the display states when user switch between documents.
    /// Each document has a corresponding UiMacroState If User only idles with documents.
    /// Each document has a corresponding UiMacroState. That means :
    ///     UiMacroState does not need to implement the IDisposable interface.
    /// When document is being recorded/played back, then UiMacroState will be recorded/played
    /// back to restore the display states when user switch between recording/playback and idling.
    /// UiMacroStates will be removed from the UiMacroStateLists after document closes.
    /// Each macro has a corresponding MacrostateColection.
    /// </summary>
    public class UIDisplayState : IDisposable
    {
        /// <summary>
        /// A shared sentinel with no macro. It never subscribes to NodeModified, and callers
        /// compare against it by reference.
        /// </summary>
        public static UIDisplayState NullState = new UIDisplayState(null);
        UiMacroNode m_UiMacro = null;
        IUiNode m_SelectedNode = null;
        double m_ScrollPosition = 0D;
        bool m_Dirty = false;

        /// <summary>
        /// Constructor
        /// </summary>
        public UIDisplayState(UiMacroNode uiMacro)
        {
            // Only states that have a macro subscribe to NodeModified, and Dispose removes only
            // those subscriptions.
            m_UiMacro = uiMacro; // can be null

            // Listen for NodeModifiedEvent so that all nodes have a chance
            // to be rebuilt before NodeModifiedEvent happens.
            if (m_UiMacro != null)
            {
                RecorderServices.Instance().NodeModified +=
                    new NodeModifiedEventHandler(uiDisplayState_NodeModified);
            }
        }

        #region IDisposable Members

        public void Dispose()
        {
            if (m_UiMacro != null)
            {
                RecorderServices.Instance().NodeModified -=
                    new NodeModifiedEventHandler(uiDisplayState_NodeModified);
            }
        }

        #endregion
        public UIDisplayState Clone()
        {
            return Clone(this.m_UiMacro);
        }

        /// <summary>
        /// Only the macro is copied. Selection, scroll position and the dirty flag start at their
        /// defaults.
        /// </summary>
        public UIDisplayState Clone(UiMacroNode uiMacro)
        {
            return new UIDisplayState(uiMacro);
        }

        public UiMacroNode UiMacroNode
        {
            get { return m_UiMacro; }
        }

        public IUiNode SelectedNode
        {
            get { return m_SelectedNode; }
            set { m_SelectedNode = value; }
        }

        public double ScrollPosition
        {
            get { return m_ScrollPosition; }
            set { m_ScrollPosition = value; }
        }

        public bool Dirty
        {
            get { return m_Dirty; }
            set { m_Dirty = value; }
        }

        /// <summary>
        /// Used only after idling/playing/recording a macro to make
        /// sure that the Ui display state is accurate.
        /// </summary>
        internal void Update()
        {
            m_Dirty = false;
            UiServices.Instance().FireStateChanged(StateChangeEvent.UserInputButtonChanged);
            if (m_UiMacro == null)
            {
                return;
            }
            // The dirty flag is cleared and listeners are notified before the rebuild, so this
            // happens even when there is no macro.
            ReBuildUiNodeTree(m_UiMacro);
        }

        private void ReBuildUiNodeTree(IUiNode uiNode)
        {
            if (uiNode == null)
            {
                return;
            }

            // The map holds the existing UI nodes keyed by INode. UI nodes are reused where they
            // already exist, so their state survives the rebuild.
            Dictionary<INode, IUiNode> map = new Dictionary<INode, IUiNode>();
            // Set map
            RecurseSetMap(uiNode, ref map);
            // Modify the UiNode tree to stay the same as INode tree.
            BuildUiNodeTree(uiNode, map);
            // Update UiNode tree's properties.
            UpdateUiNodeProperties(uiNode);
        }

        private void RecurseSetMap(IUiNode uiNode, ref Dictionary<INode, IUiNode> map)
        {
            if (uiNode == null)
            {
                return;
            }

            foreach (IUiNode child in uiNode.Children)
            {
                RecurseSetMap(child, ref map);
            }
            // A second UI node that shares an INode overwrites the first one in the map.
            map[uiNode.INode] = uiNode;
        }

        /// <summary>
        /// The function will remove all extra UiNodes from UiNode tree,
        /// add all missing UiNodes in the UiNode tree, and make the UiNode
        /// tree's structure the same as INode tree.
        /// </summary>
        private void BuildUiNodeTree(IUiNode uiNode, Dictionary<INode, IUiNode> map)
        {
            if (uiNode == null)
            {
                return;
            }

            INode inode = uiNode.INode;
            // track how many unique UiNodes we have
            int n = 0;
            // n counts the UI children placed so far. Each visible INode child ends up at UI
            // position n, in the same order as in the INode tree.
            for (int i = 0; i < inode.Children.Count; i++)
            {
                INode child = inode.Children[i];
                if (child == null)
                {
                    continue;
                }

                // Do not create UiNodes for hidden nodes.
                if (!child.Visible && !UiServices.Instance().ShowAllNodes)
                {
                    continue;
                }

                IUiNode ui = null;
                if (!map.TryGetValue(child, out ui))
                {
                    // create new UiNode
                    ui = UiServices.NodeMap.CreateUiNode(child);
                    if (ui == null)
                    {
                        continue;
                    }
                }

                if (uiNode.Children.Count <= n ||
                    uiNode.Children[n] != ui)
                {
                    // we have a new node or different node, 
                    // replace the node at the current location.
                    // if n is larger than the child size, this append the node.
                    uiNode.Children.Insert(n, ui);
                }
                n++;
                ui.Parent = uiNode;

                BuildUiNodeTree(ui, map);
            }

            // remove extra nodes
            for (int j = uiNode.Children.Count; j > n; j--)
            {
                uiNode.Children.RemoveAt(j - 1);
            }
        }


        private void UpdateUiNodeProperties(IUiNode uiNode)
        {
            foreach (IUiNode child in uiNode.Children)
            {
                UpdateUiNodeProperties(child);
            }

            BaseUiNode node = uiNode as BaseUiNode;
            if (node != null)
            {
                // An empty property name tells the bindings that every property of this node
                // changed.
                node.FirePropertyChanged(String.Empty);
            }
        }

        // Rebuild UiMacroNode if modified nodes are inside the UiMacroNode tree.
        internal void uiDisplayState_NodeModified(object senderNode, NodeModifiedEventArgs ea)
        {
            if (!DebugUtil.Verify((senderNode is INode) || (senderNode is IMacroManager)))
            {
                return;
            }
            // Events from other macros are ignored and do not set the dirty flag.
            if (senderNode != UiMacroNode.INode)
            {
                Debug.WriteLine("ignoring modified event");
                return;
            }

            // Update "Selected" status according to whom causes the NodeModified event
            if (ea.Id == NodeModifiedEventArgs.EventId.ResourceModified)
            {
                // Only a paused GetInput node, or a user message node, moves the selection.
                if (ea.Node is IGetInputNode)
                {                  
                    if (((IGetInputNode)ea.Node).Paused)
                    {
                        // GetInput has been paused during playing or recording.
                        // Switch to the selectedNode
                        SelectINode(ea.Node);
                    }
                }
                else if (ea.Node is IUserMessageNode)
                {
                    // UserMessage node has requested user's focus.
                    // Switch to the selectedNode
                    SelectINode(ea.Node);
                }
            }

            // Mark the state dirty.  In general we should only mark dirty if the 
            // change matters to this document (which indirectly means the change
            // is within the UiMacroNode being modified).  However, detecting that
            // scenario would be time-consuming so we just make the dirty state last
            // until this uiDisplayState is the current active state.
            m_Dirty = true;
        }

        private void SelectINode(INode node)
        {
            List<INode> parents = new List<INode>();
            while (node != null)
            {
                // Builds the path from the root down to node. The root at index 0 is taken to
                // correspond to UiMacroNode, so the walk starts at index 1.
                parents.Insert(0, node);
                node = node.Parent;
            }
            // Trace the UiNode corresponding to the INode parents list
            IUiNode ui = UiMacroNode;
            for (int i = 1; i < parents.Count; i++)
            {
                // A missing level gives null, and the next lookup then fails its Verify and
                // returns null as well.
                ui = FindRelatedUiNodeChildren(parents[i], ui);
            }
            if (ui == null)
            {
                return;
            }

            this.SelectedNode = ui;
            ui.Selected = true;
        }

        // find the UiNode in parentUiNode.Children whose INode
        // is same as the given node. Return null if failed.
        private IUiNode FindRelatedUiNodeChildren(INode node, IUiNode parentUiNode)
        {
            if (!DebugUtil.Verify(node != null && parentUiNode != null)) { return null; }
            foreach (IUiNode uinode in parentUiNode.Children)
            {
                if (uinode.INode == node)
                {
                    return uinode;
                }
            }
            return null;
        }
    }

    class UnitSysvars
    {
        public string AngBase;
        public string LUnits;
        public string LuPrec;
        public string AUnits;
        public string AuPrec;
        public string AngDir;
        public string UnitMode;
    }

    class UIDocData
    {
        Document m_doc = null;
        IRecorderServices m_services;

        UIDisplayState m_RecordDisplayState = UIDisplayState.NullState;
        UIDisplayState m_PlayDisplayState = UIDisplayState.NullState;
        UnitSysvars m_displaySysvars = new UnitSysvars();

        bool m_dialogExpanded = true;

        public UIDocData(Document doc)
        {
            m_services = RecorderServices.Instance();
            m_doc = doc;
        }

        public UIDisplayState RecordDisplayState
        {
            get { return m_RecordDisplayState; }
            set { m_RecordDisplayState = value; }
        }

        public UIDisplayState PlayDisplayState
        {
            get { return m_PlayDisplayState; }
            set { m_PlayDisplayState = value; }
        }

        public UIDisplayState DisplayState
        {
            get
            {
                switch (Mode)
                {
                    case RecordingMode.Recording:
                        return RecordDisplayState;
                    case RecordingMode.Playback:
                        return PlayDisplayState;
                    default:
                        // The idle state is shared through UiServices rather than kept per
                        // document here.
                        return UiServices.Instance().CurrentIdleDisplayState; //Idle.
                }
            }
        }

        public bool IsDialogExpanded
        {
            get { return m_dialogExpanded; }
            set { m_dialogExpanded = value; }
        }

        public IMacroNode Macro
        {
            get { return DisplayState.UiMacroNode != null ? DisplayState.UiMacroNode.INode as IMacroNode : null; }
        }

        public RecordingMode Mode
        {
            get
            {
                if (m_services.GetDocumentData(m_doc).MacroRecorder.IsRecording)
                {
                    return RecordingMode.Recording;
                }
                if (Utils.IsInCommandStack(Autodesk.AutoCAD.Runtime.CommandFlags.ActionMacro))
                {
                    // While an action macro is on the command stack, this reports Playback only
                    // after a play display state has been assigned.
                    if (PlayDisplayState == UIDisplayState.NullState) //can still be IsInPaletteRecord when invalid
                    {
                        return RecordingMode.Idle;
                    }
                    else
                    {
                        return RecordingMode.Playback;
                    }
                }
                return RecordingMode.Idle;
            }
        }

        public UnitSysvars UnitVars
        {
            get { return m_displaySysvars; }
        }

    }

    /// <summary>
    /// Collection of UiDisplayStates
    /// </summary>
    class UiDisplayStateCollection : Dictionary<string, UIDisplayState>
    {
        public UiDisplayStateCollection()
        {
        }

        public UIDisplayState Current
        {
            get
            {
                // An empty collection always reports NullState and overwrites whatever was stored
                // as current before.
                if (Count == 0)
                {
                    m_current = UIDisplayState.NullState;
                }
                return m_current;
            }
            set { m_current = value; }
        }
        private UIDisplayState m_current = UIDisplayState.NullState;
    }
}

/*
 * Maps recorded node type names to the UI node classes that display them, and builds the UI node
 * for a given recorded node. CreateUiNode hides invisible nodes unless all nodes are shown. It
 * then tries the node's NodeId, followed by the full names of its base classes that still
 * implement INode. If none match, it falls back to BaseUiNode and remembers that fallback under
 * the NodeId. The IDictionary members expose the map so callers can register or replace mappings,
 * which later CreateUiNode calls then use.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.MacroRecorder;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
    using Autodesk.AutoCAD.Internal;

    /// <summary>
    /// This class creates the appropriate node type depending on the data node.
    /// </summary>
    public class UiNodeMap : IDictionary<string, Type>
    {
        /// <summary>
        /// Keys are node type names as given by NodeId or Type.FullName; values are UI node types
        /// that need a public constructor taking one INode.
        /// </summary>
        private Dictionary<string, Type> m_nodeTypeMap = new Dictionary<string, Type>();

        public UiNodeMap()
        {
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.MacroNode", typeof(UiMacroNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.CommandNode", typeof(UiCommandNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.GetPointNode", typeof(UiGetPointNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.GetBasePointNode", typeof(UiGetBasePointNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.ModalDialogNode", typeof(UiModalDialogNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.GetInputNode", typeof(UiGetInputNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.ViewNode", typeof(UiViewNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.SelectObjectsPointNode", typeof(UiSelectObjectsPointNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.SelectObjectsNode", typeof(UiSelectObjectsNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.SelectObjectsModeNode", typeof(UiSelectObjectsModeNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.PropertyInspectorNode", typeof(UiPropertyInspectorNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.UserMessageNode", typeof(UiUserMessageNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.InPlaceEditNode", typeof(UiInPlaceEditNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.SysvarNode", typeof(UiSysvarNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.LayoutEventNode", typeof(UiLayoutEventNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.OPMObjectFilterNode", typeof(UiOPMObjectFilterNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.PropertyPaletteNode", typeof(UiPropertyPaletteNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.UcsNode", typeof(UiUcsNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.ViewportChangeNode", typeof(UiViewportChangeNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.ViewportResizeNode", typeof(UiViewportResizeNode));
            // PickFirstNode shares UiSelectObjectsNode, which tells such nodes apart by interface
            // and labels them Pickfirst.
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.PickFirstNode", typeof(UiSelectObjectsNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.ToolPaletteItemNode", typeof(UiToolPaletteItemNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.MacroCommandNode", typeof(UiMacroCommandNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.PropertyInspectorDialogNode", typeof(UiPropertyInspectorDialogNode));
            m_nodeTypeMap.Add("Autodesk.AutoCAD.MacroRecorder.GetColorNode", typeof(UiGetColorNode));
        }

        public IUiNode CreateUiNode(INode node)
        {
            // A null node throws before any lookup, and an invisible node returns null below, so
            // callers must handle a null result.
            if (node == null)
            {
                throw new ArgumentNullException("node");
            }

            // The first lookup uses NodeId rather than the runtime type name, so a node can be
            // mapped by its id even when its class is not registered.
            string key = node.NodeId;

            //only visible nodes are displayed in the UI unless otherwise
            //ordered.
            if (!node.Visible && !UiServices.Instance().ShowAllNodes)
            {
                return null;
            }

            // Search class hierarchy to find the closest node supported by UI
            Type type = node.GetType();
            // Example: suppose NodeId has no entry and the node's class derives from a class whose
            // full name is Autodesk.AutoCAD.MacroRecorder.GetPointNode. The second pass then finds
            // that key and returns a UiGetPointNode.
            while (true)
            {
                IUiNode uiNode = CreateUiNode(node, key);
                if (uiNode != null)
                {
                    return uiNode;
                }

                type = type.BaseType;
                // The climb stops at the first base class that no longer implements an interface
                // named INode, or at the root of the hierarchy.
                if (type == null || type.GetInterface("INode") == null)
                {
                    break;
                }
                key = type.FullName;
            }

            // Storing BaseUiNode under the NodeId lets the next node with this id hit the map on
            // its first lookup instead of walking the hierarchy again.
            m_nodeTypeMap[node.NodeId] = typeof(BaseUiNode);
            return new BaseUiNode(node);
        }

        private IUiNode CreateUiNode(INode node, string key)
        {
            if (node == null)
            {
                throw new ArgumentNullException("node");
            }

            //if this type is not available, return null.
            if (!m_nodeTypeMap.TryGetValue(key, out Type uiNodeType))
            {
                return null;
            }

            //locate the constructor we need to use for UiNode.            
            var cInfo = uiNodeType.GetConstructor(new Type[] { typeof(INode) });
            //construct the node
            object[] parameters = new object[] { node };
            // GetConstructor finds only a public instance constructor with exactly one INode
            // parameter. A constructed object that is not an IUiNode becomes null, which makes the
            // caller move on to the next base class.
            return cInfo.Invoke(parameters) as IUiNode;
        }

        #region IDictionary<string,Type> Members

        public void Add(string key, Type value)
        {
            // Null types are rejected here; a duplicate key throws ArgumentException from the
            // inner Dictionary.
            if (value == null)
            {
                throw new Exception("The value is empty.");
            }
            m_nodeTypeMap.Add(key, value);
        }

        public bool ContainsKey(string key)
        {
            return m_nodeTypeMap.ContainsKey(key);
        }

        public ICollection<string> Keys
        {
            get { return m_nodeTypeMap.Keys; }
        }

        public bool Remove(string key)
        {
            return m_nodeTypeMap.Remove(key);
        }

        public bool TryGetValue(string key, out Type value)
        {
            return m_nodeTypeMap.TryGetValue(key, out value);
        }

        public ICollection<Type> Values
        {
            get { return m_nodeTypeMap.Values; }
        }

        public Type this[string key]
        {
            get
            {
                // Reading a key that is not mapped throws KeyNotFoundException; TryGetValue probes
                // without throwing.
                return m_nodeTypeMap[key];
            }
            set
            {
                // Unlike Add, the indexer replaces an existing mapping instead of throwing, but it
                // still rejects null.
                if (value == null)
                {
                    throw new Exception("The value is empty.");
                }

                m_nodeTypeMap[key] = value;
            }
        }

        #endregion

        #region ICollection<KeyValuePair<string,Type>> Members

        public void Add(KeyValuePair<string, Type> item)
        {
            ((ICollection<KeyValuePair<string, Type>>)m_nodeTypeMap).Add(item);
        }

        /// <summary>
        /// Clearing also removes the built-in mappings, after which every visible node falls back
        /// to BaseUiNode until types are registered again.
        /// </summary>
        public void Clear()
        {
            ((ICollection<KeyValuePair<string, Type>>)m_nodeTypeMap).Clear();
        }

        public bool Contains(KeyValuePair<string, Type> item)
        {
            return ((ICollection<KeyValuePair<string, Type>>)m_nodeTypeMap).Contains(item);
        }

        public void CopyTo(KeyValuePair<string, Type>[] array, int arrayIndex)
        {
            ((ICollection<KeyValuePair<string, Type>>)m_nodeTypeMap).CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return ((ICollection<KeyValuePair<string, Type>>)m_nodeTypeMap).Count; }
        }

        public bool IsReadOnly
        {
            get { return ((ICollection<KeyValuePair<string, Type>>)m_nodeTypeMap).IsReadOnly; }
        }

        public bool Remove(KeyValuePair<string, Type> item)
        {
            return ((ICollection<KeyValuePair<string, Type>>)m_nodeTypeMap).Remove(item);
        }

        #endregion

        #region IEnumerable<KeyValuePair<string,Type>> Members

        public IEnumerator<KeyValuePair<string, Type>> GetEnumerator()
        {
            return ((IEnumerable<KeyValuePair<string, Type>>)m_nodeTypeMap).GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return ((System.Collections.IEnumerable)m_nodeTypeMap).GetEnumerator();
        }

        #endregion

    }
}

/*
 * Collects the outcome of an unordered collection comparison. CollectionObjectsCompare fills the
 * public count fields and the added and removed lists directly. IsSame is true only when none of
 * them reports a difference. DumpXmlNodes renders the differences as one
 * CollectionCompareDifference element, or returns nothing when the collections match.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Collections.Generic;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
    public class CollectionObjectsCompareResult : ICompareResult
    {
        /// <summary>
        /// Set together with the two counts when the collections differ in size.
        /// </summary>
        public bool m_CountDifferent;
        private CollectionProperty m_baseArray;
        private CollectionProperty m_refArray;
        public int m_baseCount;
        public int m_refCount;
        public List<ObjectProps> RemovedObjects = new List<ObjectProps>();
        public List<ObjectProps> AddedObjects = new List<ObjectProps>();

        public CollectionObjectsCompareResult(CollectionProperty baseArray, CollectionProperty refArray)
        {
            this.m_baseArray = baseArray;
            this.m_refArray = refArray;
        }
        public bool IsSame()
        {
            // Example: base {a, b, c} against ref {a, b} gives a count difference plus one removed
            // item, so the result is false.
            return ((!this.m_CountDifferent) && (this.AddedObjects.Count == 0)) && (this.RemovedObjects.Count == 0);
        }
        public XmlNode[] DumpXmlNodes(XmlDocument document)
        {
            if (this.IsSame())
            {
                // An empty array lets a parent result append nothing for matching collections.
                return new XmlNode[0];
            }
            XmlNode xmlnode = XmlUtility.CreateXmlNode(document, "CollectionCompareDifference");
            // Type is the runtime type name of the base collection, or empty when it is null; Name
            // is the property name carried by the ObjectProps.
            string name = (this.m_baseArray.TheObject == null) ? "" : this.m_baseArray.TheObject.GetType().Name;
            xmlnode.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Type", name));
            xmlnode.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Name", this.m_baseArray.Name));
            if (this.m_CountDifferent)
            {
                XmlNode countNode = XmlUtility.CreateXmlNode(document, "CountDifferent");
                countNode.AppendChild(XmlUtility.CreateXmlNode(document, "BaseCount", this.m_baseCount.ToString()));
                // The reference count is labelled ModifiedCount in the output.
                countNode.AppendChild(XmlUtility.CreateXmlNode(document, "ModifiedCount", this.m_refCount.ToString()));
                xmlnode.AppendChild(countNode);
            }
            if (this.AddedObjects.Count > 0)
            {
                XmlNode addedItemNode = XmlUtility.CreateXmlNode(document, "AddedObjects");
                foreach (ObjectProps p in this.AddedObjects)
                {
                    // Each item is written as its brief string rather than as a full property
                    // dump.
                    addedItemNode.AppendChild(XmlUtility.CreateXmlNode(document, "AddedItem", p.GetBriefString()));
                }
                xmlnode.AppendChild(addedItemNode);
            }
            if (this.RemovedObjects.Count > 0)
            {
                XmlNode removedItemNode = XmlUtility.CreateXmlNode(document, "RemovedObjects");
                foreach (ObjectProps p1 in this.RemovedObjects)
                {
                    removedItemNode.AppendChild(XmlUtility.CreateXmlNode(document, "RemovedItem", p1.GetBriefString()));
                }
                xmlnode.AppendChild(removedItemNode);
            }
            return new XmlNode[] { xmlnode };
        }
    }
}

/*
 * Holds the outcome of an ordered list comparison, filled in by ListObjectsCompare: either a count
 * mismatch or the per-index results that differed. DumpXmlNodes writes a ListCompareDifference
 * element holding the counts and a ModifiedItems element with each differing child's own XML.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Collections.Generic;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
  public class ListObjectsCompareResult : ICompareResult
  {
    /// <summary>
    /// When this is true, m_differences stays empty because the comparer stops before comparing
    /// elements.
    /// </summary>
    internal bool m_CountDifferent;
    private ListProperty m_baseArray;
    private ListProperty m_refArray;
    internal int m_baseCount;
    internal int m_refCount;
    internal List<ICompareResult> m_differences = new List<ICompareResult>();
    public ListObjectsCompareResult(ListProperty baseArray, ListProperty refArray)
    {
      m_baseArray = baseArray;
      m_refArray = refArray;
    }
    public bool IsSame()
    {
      if (m_CountDifferent) return false;
      return (m_differences.Count == 0);
    }
    public XmlNode[] DumpXmlNodes(XmlDocument document)
    {
      if (IsSame())
      {
        // Matching lists contribute no nodes to the parent.
        return new XmlNode[0];
      }
      XmlNode node = XmlUtility.CreateXmlNode(document, "ListCompareDifference");
      string type = (m_baseArray.TheObject == null) ? "" : m_baseArray.TheObject.GetType().Name;
      node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Type", type));
      node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Name", m_baseArray.Name));
      if (m_CountDifferent)
      {
        XmlNode countNode = XmlUtility.CreateXmlNode(document, "CountDifferent");
        countNode.AppendChild(XmlUtility.CreateXmlNode(document, "BaseCount", m_baseCount.ToString()));
        // The reference count is written as ModifiedCount.
        countNode.AppendChild(XmlUtility.CreateXmlNode(document, "ModifiedCount", m_refCount.ToString()));
        node.AppendChild(countNode);
      }
      if (m_differences.Count > 0)
      {
        XmlNode differentNode = XmlUtility.CreateXmlNode(document, "ModifiedItems");
        // ModifiedItems is attached before it is filled; the children are appended into it
        // afterwards.
        node.AppendChild(differentNode);
        foreach (ICompareResult result in m_differences)
        {
          foreach (XmlNode childnode in result.DumpXmlNodes(document))
          {
            differentNode.AppendChild(childnode);
          }


        }
      }
      return new XmlNode[] { node };
    }

  }
}

/*
 * Records whether two customization objects matched, why they did not, and the differing
 * sub-results found while walking their properties. DumpXmlNodes turns that record into a
 * CustomizationPropertyCompare element.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
  public class CustomizationCompareResult : ICompareResult
  {
    /// <summary>
    /// Holds only the sub-results that reported a difference.
    /// </summary>
    internal List<ICompareResult> m_subResults = new List<ICompareResult>();
    internal bool m_isSame = true;
    /// <summary>
    /// Cleared together with m_isSame when only one of the objects is null; m_isTypeSame is cleared
    /// the same way on a type mismatch.
    /// </summary>
    internal bool m_isNullStateSame = true;
    internal bool m_isTypeSame = true;
    private CustomizationProperty m_baseProps;
    private CustomizationProperty m_refProps;
    public CustomizationCompareResult(CustomizationProperty baseProps, CustomizationProperty refProps)
    {
      m_baseProps = baseProps;
      m_refProps = refProps;
    }
    private StringCollection dumpHeader()
    {
      StringCollection sc = new StringCollection();
      string basetype = (m_baseProps.TheObject == null) ? "" : m_baseProps.TheObject.GetType().Name;

      sc.Add("Customization Property Compare:" + basetype + " : " + m_baseProps.Name);
      return sc;
    }

    public bool IsSame()
    {
      return m_isSame;
    }
    public XmlNode[] DumpXmlNodes(XmlDocument document)
    {
      List<XmlNode> nodes = new List<XmlNode>();
      // Matching objects produce an empty array, so a parent appends nothing. When the only
      // difference was a property that is null in the base alone, no sub-result exists and the
      // element is emitted without children.
      if (!IsSame())
      {
        XmlNode node = XmlUtility.CreateXmlNode(document, "CustomizationPropertyCompare");
        string type = (m_baseProps.TheObject == null) ? "" : m_baseProps.TheObject.GetType().Name;
        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Type", type));
        node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Name", m_baseProps.Name));
        // A null or type mismatch has no sub-results to show, so both objects are written as brief
        // strings instead.
        if (!m_isNullStateSame || !m_isTypeSame)
        {
          node.AppendChild(XmlUtility.CreateXmlNode(document, "Base", m_baseProps.GetBriefString()));
          node.AppendChild(XmlUtility.CreateXmlNode(document, "Ref", m_refProps.GetBriefString()));
        }
        else
        {
          foreach (ICompareResult result in m_subResults)
          {
            foreach (XmlNode xmlnode in result.DumpXmlNodes(document))
            {
              node.AppendChild(xmlnode);
            }
          }
        }
        nodes.Add(node);
      }
      return nodes.ToArray();
    }
  }
}

/*
 * Reports a string-like comparison: IsSame returns the flag set by StringLikeCompare, and a
 * difference is written as one DifferentValue element holding the base and reference texts.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
  public class StringLikeCompareResult : ICompareResult
  {
    internal bool m_isSame = true;
    private StringLikeProperty m_baseProp;
    private StringLikeProperty m_refProp;
    public StringLikeCompareResult(StringLikeProperty baseProp, StringLikeProperty refProp)
    {
      m_baseProp = baseProp;
      m_refProp = refProp;
    }
    public bool IsSame()
    {
      return m_isSame;
    }

    public XmlNode[] DumpXmlNodes(XmlDocument document)
    {
      if (IsSame())
      {
        // Matching values give an empty array, so parent dumps skip them.
        return new XmlNode[0];
      }

      XmlNode node = XmlUtility.CreateXmlNode(document, "DifferentValue");
      // Type is the base value's runtime type name, or empty when the base value is null.
      string type = (m_baseProp.TheObject == null) ? "" : m_baseProp.TheObject.GetType().Name;
      node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Type", type));
      node.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "Name", m_baseProp.Name));
      node.AppendChild(XmlUtility.CreateXmlNode(document, "BaseValue", m_baseProp.ToString()));
      // The reference text is labelled ModifiedValue, as the list and collection dumps label the
      // reference count ModifiedCount.
      node.AppendChild(XmlUtility.CreateXmlNode(document, "ModifiedValue", m_refProp.ToString()));
      return new XmlNode[] { node };
    }
  }
}

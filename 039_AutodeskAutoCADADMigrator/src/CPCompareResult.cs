using Autodesk.AutoCAD.ADMigrator;
using System.Xml;
namespace Autodesk.AutoCAD.ADMigrator
{
  /// <summary>
  /// Wrapper that forwards to whichever concrete result CPCompare chose. m_actualResult must be set
  /// before IsSame or DumpXmlNodes is called.
  /// </summary>
  public class CPCompareResult : ICompareResult
  {

    #region ICompareResult Members

    internal ICompareResult m_actualResult;
    public bool IsSame()
    {
      return m_actualResult.IsSame();
    }

    public XmlNode[] DumpXmlNodes(XmlDocument document)
    {
      return m_actualResult.DumpXmlNodes(document);

    }

    #endregion
    internal XmlDocument m_xmlDocument = new XmlDocument();
    /// <summary>
    /// Appends a declaration and the nodes each time it runs, so a second call on the same instance
    /// would add a second declaration to the document.
    /// </summary>
    public XmlDocument DumpDocument()
    {
      XmlNode node = m_xmlDocument.CreateXmlDeclaration("1.0", null, null);
      m_xmlDocument.AppendChild(node);
      XmlNode[] childnodes = this.DumpXmlNodes(m_xmlDocument);
      foreach (XmlNode childnode in childnodes)
      {
        m_xmlDocument.AppendChild(childnode);

      }

      return m_xmlDocument;
    }
  }
}

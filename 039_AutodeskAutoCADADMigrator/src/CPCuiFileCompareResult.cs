using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
  /// <summary>
  /// Root result for a menu customization file comparison. m_actureResult holds either a checksum
  /// result or a property-level result.
  /// </summary>
  public class CPCuiFileCompareResult : ICompareResult
  {
    internal bool m_same = true;
    internal ICompareResult m_actureResult;

    private string m_baseCuiFile;
    private string m_refCuiFile;


    public CPCuiFileCompareResult(string baseCuiFile, string refCuiFile)
    {
      m_baseCuiFile = baseCuiFile;
      m_refCuiFile = refCuiFile;
    }

    public bool IsSame()
    {
      // m_actureResult must have been set by CPCuiFileCompare.Compare before this is called.
      return m_actureResult.IsSame();
    }


    public XmlNode[] DumpXmlNodes(XmlDocument document)
    {
      XmlElement element = document.CreateElement("CuiCompareRoot");
      element.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseFile", m_baseCuiFile.ToLower()));
      element.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "ReferenceFile", m_refCuiFile.ToLower()));
      // When the files match, only a "Same!" marker is written instead of any detail.
      if (m_actureResult.IsSame())
      {
        element.AppendChild(XmlUtility.CreateXmlNode(document, "Result", "Same!"));
      }
      else
      {
        foreach (XmlNode node in m_actureResult.DumpXmlNodes(document))
        {
          element.AppendChild(node);
        }
      }

      return new XmlNode[] { element };
    }
  }
}

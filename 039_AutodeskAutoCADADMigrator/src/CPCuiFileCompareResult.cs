using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
  /// <summary>
  /// Root result for a menu customization file comparison. m_actualResult holds either a checksum
  /// result or a property-level result.
  /// </summary>
  public class CPCuiFileCompareResult : ICompareResult
  {
    internal bool m_same = true;
    internal ICompareResult m_actualResult;

    private string m_baseCuiFile;
    private string m_refCuiFile;


    public CPCuiFileCompareResult(string baseCuiFile, string refCuiFile)
    {
      m_baseCuiFile = baseCuiFile;
      m_refCuiFile = refCuiFile;
    }

    public bool IsSame()
    {
      // m_actualResult must have been set by CPCuiFileCompare.Compare before this is called.
      return m_actualResult.IsSame();
    }


    public XmlNode[] DumpXmlNodes(XmlDocument document)
    {
      XmlElement element = document.CreateElement("CuiCompareRoot");
      element.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseFile", m_baseCuiFile.ToLower()));
      element.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "ReferenceFile", m_refCuiFile.ToLower()));
      // When the files match, only a "Same!" marker is written instead of any detail.
      if (m_actualResult.IsSame())
      {
        element.AppendChild(XmlUtility.CreateXmlNode(document, "Result", "Same!"));
      }
      else
      {
        foreach (XmlNode node in m_actualResult.DumpXmlNodes(document))
        {
          element.AppendChild(node);
        }
      }

      return new XmlNode[] { element };
    }
  }
}

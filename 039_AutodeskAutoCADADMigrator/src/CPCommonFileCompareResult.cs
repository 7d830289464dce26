/*
 * Holds the outcome of a whole-file checksum comparison. IsSame reports the MD5 flag set by
 * CPCommonFileCompare, and DumpXmlNodes writes one FileCompareRoot element that names both
 * lower-cased paths and carries a fixed same or different message.
 */
using Autodesk.AutoCAD.ADMigrator;
using System;
using System.Xml;
namespace Autodesk.AutoCAD.ADMigrator
{
  public class CPCommonFileCompareResult : ICompareResult
  {

    /// <summary>
    /// Defaults to false, so a result dumped before Compare runs reports the files as different.
    /// </summary>
    internal bool IsMd5Same { get; set; }

    private string m_baseLocation;
    private string m_refLocation;
    public CPCommonFileCompareResult(string baseFile, string refFile)
    {
      m_baseLocation = baseFile;
      m_refLocation = refFile;
    }

    public bool IsSame()
    {
      return IsMd5Same;

    }

    public XmlNode[] DumpXmlNodes(XmlDocument document)
    {
      XmlElement element = document.CreateElement("FileCompareRoot");
      element.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "BaseFile", m_baseLocation.ToLower()));
      element.Attributes.Append(XmlUtility.CreateXmlAttribute(document, "ReferenceFile", m_refLocation.ToLower()));
      if (this.IsSame())
        element.InnerText = "Files are Same!";
      else
        element.InnerText = "Files are different!";
      return new XmlNode[] { element };
    }


  }
}

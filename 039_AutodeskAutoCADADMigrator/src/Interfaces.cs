/*
 * Comparer contract: Compare returns a result that reports equality and renders itself as nodes of
 * a given XmlDocument.
 */
using System.Xml;

namespace Autodesk.AutoCAD.ADMigrator
{
    public interface ICompare
    {
        ICompareResult Compare();
    }
    public interface ICompareResult
    {
        bool IsSame();
        XmlNode[] DumpXmlNodes(XmlDocument document);
    }
}

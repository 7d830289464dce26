/*
 * Checks in the constructor that both paths name existing files, then Compare sets the result's
 * checksum flag from FileUtil.isMd5Same on the two paths and returns that one result object.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System.IO;
namespace Autodesk.AutoCAD.ADMigrator
{
  public class CPCommonFileCompare : ICompare
  {
    private string m_baseLocation;
    private string m_refLocation;
    private CPCommonFileCompareResult m_result;


    public CPCommonFileCompare(string baseFile, string refFile)
    {
      if (!File.Exists(baseFile)
        || !File.Exists(refFile))
      {
        // Also thrown when either path is a folder, because File.Exists is false for directories.
        throw new System.IO.FileNotFoundException("File not found!");
      }

      m_baseLocation = baseFile;
      m_refLocation = refFile;
      m_result = new CPCommonFileCompareResult(baseFile, refFile);
    }

    public ICompareResult Compare()
    {
      //so far we only use md5 to compare
      m_result.IsMd5Same = FileUtil.isMd5Same(m_baseLocation, m_refLocation);
      return m_result;
    }
  }
}

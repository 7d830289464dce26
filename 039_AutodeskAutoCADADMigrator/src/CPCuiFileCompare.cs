/*
 * Compares two menu customization files in two stages. The constructor loads both files into
 * CustomizationSection objects. Compare first runs a whole-file checksum and returns at once if it
 * matches. Otherwise it wraps each section in a CustomizationProperty and walks their properties
 * with CustomizationCompare. Whichever inner result is produced is stored in the same
 * CPCuiFileCompareResult.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System.IO;

namespace Autodesk.AutoCAD.ADMigrator
{
  public class CPCuiFileCompare : ICompare
  {
    private CustomizationSection m_baseCuiFile;
    private CustomizationSection m_refCuiFile;
    private string m_baseCuiFileName;
    private string m_refCuiFileName;
    private CPCuiFileCompareResult m_compareResult;

    public CPCuiFileCompare(string baseCuiFile, string refCuiFile)
    {
      if (!File.Exists(baseCuiFile)
       || !File.Exists(refCuiFile))
      {
        throw new FileNotFoundException("the Cui file not exists");
      }
      m_baseCuiFile = new CustomizationSection(baseCuiFile, true, false);
      m_refCuiFile = new CustomizationSection(refCuiFile, true, false);
      m_baseCuiFileName = baseCuiFile;
      m_refCuiFileName = refCuiFile;
      m_compareResult = new CPCuiFileCompareResult(baseCuiFile, refCuiFile);
    }
    public ICompareResult Compare()
    {
      CPCommonFileCompare md5compare = new CPCommonFileCompare(m_baseCuiFileName, m_refCuiFileName);
      var result = md5compare.Compare();
      // When the files are identical byte for byte, this skips the property walk entirely.
      if (result.IsSame())
      {
        m_compareResult.m_actualResult = result;
        return m_compareResult;
      }
      CustomizationCompare actualCompare = new CustomizationCompare(new CustomizationProperty(m_baseCuiFile), new CustomizationProperty(m_refCuiFile));

      m_compareResult.m_actualResult = actualCompare.Compare();
      return m_compareResult;
    }
  }
}

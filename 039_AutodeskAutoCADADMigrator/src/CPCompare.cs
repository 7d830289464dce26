/*
 * Classifies two paths and hands them to a comparer for their kind. GetInputType decides the kind:
 * a folder, a missing path, or a file whose extension is recognised. Compare switches on the base
 * path's kind alone, builds the matching comparer, and stores that comparer's result inside a
 * CPCompareResult wrapper. IsCompareArgValid is the only place that looks at the reference path's
 * kind, so it should be checked before Compare. PrintCompareErrorMessage returns usage text for a
 * command-line caller.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.IO;
using System.Collections.Specialized;
namespace Autodesk.AutoCAD.ADMigrator
{
  public class CPCompare : ICompare
  {
    #region types
    public enum CompareType
    {
      Invalid,
      Zip,
      Folder,
      NormalFile,
      CUI,
      CUIX,
      PGP,
      AWS,
      ATC
    }
    #endregion
    private string m_baselocation;
    private string m_reflocation;
    /// <summary>
    /// One wrapper per instance; each Compare call overwrites its inner result, so repeated calls
    /// return the same object.
    /// </summary>
    CPCompareResult m_result = new CPCompareResult();
    public CPCompare(string baseLoation, string refLocation)
    {
      m_baselocation = baseLoation;
      m_reflocation = refLocation;
    }

    /// <summary>
    /// True only when both paths resolve to the same kind and that kind is not Invalid. For
    /// example, a .zip base with a folder reference returns false.
    /// </summary>
    public bool IsCompareArgValid()
    {
      CompareType baseType = CPCompare.GetInputType(m_baselocation);
      CompareType refType = CPCompare.GetInputType(m_reflocation);
      if (baseType == CompareType.Invalid || refType == CompareType.Invalid)
        return false;
      if (baseType != refType)
        return false;

      return true;
    }

    public ICompareResult Compare()
    {
      // Only the base kind is examined, so a reference path of another kind reaches a comparer
      // built for the wrong kind unless IsCompareArgValid was checked first.
      CompareType baseType = CPCompare.GetInputType(m_baselocation);

      ICompareResult actualResult = null;
      switch (baseType)
      {
        case CompareType.Zip:
          {
            CPZipCompare actualCompare = new CPZipCompare(m_baselocation, m_reflocation);
            actualResult = ((ICompare)actualCompare).Compare();
            break;
          }
        case CompareType.NormalFile:
          {
            CPCommonFileCompare actualCompare = new CPCommonFileCompare(m_baselocation, m_reflocation);
            actualResult = ((ICompare)actualCompare).Compare();
            break;
          }
        case CompareType.Folder:
          {
            CPFolderCompare actualCompare = new CPFolderCompare(m_baselocation, m_reflocation);
            actualResult = ((ICompare)actualCompare).Compare();
            break;
          }
        case CompareType.PGP:
          {
            CPPgpCompare actualCompare = new CPPgpCompare(m_baselocation, m_reflocation);
            actualResult = ((ICompare)actualCompare).Compare();
            break;
          }
        case CompareType.AWS:
          {
            CPXmlCompare actualCompare = new CPXmlCompare(m_baselocation, m_reflocation, CPXmlCompare.XmlType.AWS);
            actualResult = ((ICompare)actualCompare).Compare();
            break;
          }
        case CompareType.ATC:
          {
            CPXmlCompare actualCompare = new CPXmlCompare(m_baselocation, m_reflocation, CPXmlCompare.XmlType.ATC);
            actualResult = ((ICompare)actualCompare).Compare();
            break;
          }
        // Both menu customization extensions share one comparer.
        case CompareType.CUI:
        case CompareType.CUIX:
          {
            CPCuiFileCompare actualCompare = new CPCuiFileCompare(m_baselocation, m_reflocation);
            actualResult = ((ICompare)actualCompare).Compare();
            break;
          }
        // Reached for Invalid, that is, a base path that is neither a folder nor an existing file.
        default:
          {
            throw new NotImplementedException();
          }
      }

      // The wrapper forwards IsSame and DumpXmlNodes to this inner result.
      m_result.m_actualResult = actualResult;
      return m_result;
    }
    public static CPCompare.CompareType GetInputType(string location)
    {
      // Folders are tested first, so a directory whose name ends in .zip still counts as a Folder.
      if (Directory.Exists(location))
      {
        return CompareType.Folder;
      }
      if (!File.Exists(location))
      {
        return CompareType.Invalid;
      }
      // Extensions are matched case-insensitively through ToLower. For example, C:\A.CUIX yields
      // CUIX, because a name ending in .cuix does not end in .cui.
      if (location.ToLower().EndsWith(".zip"))
      {
        return CompareType.Zip;
      }
      else if (location.ToLower().EndsWith(".cui"))
      {
        return CompareType.CUI;
      }
      else if (location.ToLower().EndsWith(".cuix"))
      {
        return CompareType.CUIX;
      }
      else if (location.ToLower().EndsWith(".pgp"))
      {
        return CompareType.PGP;
      }
      else if (location.ToLower().EndsWith(".aws"))
      {
        return CompareType.AWS;
      }
      else if (location.ToLower().EndsWith(".atc"))
      {
        return CompareType.ATC;
      }
      // Any existing file without a listed extension is compared by checksum.
      return CompareType.NormalFile;
    }

    /// <summary>
    /// Only builds the usage lines; printing is left to the caller.
    /// </summary>
    public static StringCollection PrintCompareErrorMessage()
    {
      StringCollection sc = new StringCollection();
      sc.Add("Args format error, the CPCompare can compare 2 zip files, 2 folders or 2 files");
      sc.Add("sample: CPCompare c:\\base.zip c:\\ref.zip out.xml[optional]");
      sc.Add("CPCompare c:\\temp\\baseFolder c:\\temp\\reffolder out.xml[optional]");
      sc.Add("CPCompare c:\\temp\\baseFile c:\\temp\\refFile out.xml[optional]");
      sc.Add("CPCompare c:\\temp\\baseFile.cuix c:\\temp\\refFile.cuix out.xml[optional]");
      sc.Add("CPCompare c:\\temp\\baseFile.pgp c:\\temp\\refFile.pgp out.xml[optional]");
      return sc;
    }
  }
}

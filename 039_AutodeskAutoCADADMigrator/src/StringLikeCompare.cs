/*
 * Compares two string-like values: a pair where only one side is null is different, and otherwise
 * the two wrappers' ToString texts must match exactly, case included.
 */
using Autodesk.AutoCAD.ADMigrator;
namespace Autodesk.AutoCAD.ADMigrator
{
  public class StringLikeCompare : ICompare
  {
    private StringLikeCompareResult m_result;
    private StringLikeProperty m_baseProp;
    private StringLikeProperty m_refProp;

    #region ICompare Members
    public StringLikeCompare(StringLikeProperty baseProp, StringLikeProperty refProp)
    {
      m_baseProp = baseProp;
      m_refProp = refProp;
      m_result = new StringLikeCompareResult(baseProp, refProp);
    }

    public ICompareResult Compare()
    {
      // The result object is reused, so each call overwrites m_isSame.
      if (!CustomizationUtility.ObjectsNullStateSame(m_baseProp.TheObject, m_refProp.TheObject))
      {
        m_result.m_isSame = false;
      }
      else
      {
        m_result.m_isSame = (m_baseProp.ToString() == m_refProp.ToString());
      }
      return m_result;
    }
    #endregion
  }
}

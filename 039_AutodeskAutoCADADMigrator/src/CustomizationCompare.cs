/*
 * Compares two customization objects property by property. It first rejects pairs that differ in
 * null state or in runtime type, and records which check failed so the result can print both
 * objects instead. Otherwise it walks the name/value pairs of both objects and recurses through
 * CompareObjectGenerator, keeping only the sub-results that differ.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ADMigrator
{
  public class CustomizationCompare : ICompare
  {
    private CustomizationProperty m_baseProps;
    private CustomizationProperty m_refProps;
    private CustomizationCompareResult m_result;
    public CustomizationCompare(CustomizationProperty baseProps, CustomizationProperty refProps)
    {

      this.m_baseProps = baseProps;
      this.m_refProps = refProps;
      this.m_result = new CustomizationCompareResult(baseProps, refProps);
    }
    public ICompareResult Compare()
    {
      if (!CustomizationUtility.ObjectsNullStateSame(this.m_baseProps.TheObject, this.m_refProps.TheObject))
      {
        this.m_result.m_isSame = false;
        this.m_result.m_isNullStateSame = false;
        return this.m_result;
      }
      else if (!CustomizationUtility.ObjectsTypeSame(this.m_baseProps.TheObject, this.m_refProps.TheObject))
      {
        this.m_result.m_isSame = false;
        this.m_result.m_isTypeSame = false;
        return this.m_result;
      }
      // Pairs are matched by index, which relies on both objects sharing a type and therefore a
      // property order; refPairs needs at least as many entries as basePairs.
      List<PropertyValuePair> basePairs = this.m_baseProps.GetNameValuePairs();
      List<PropertyValuePair> refPairs = this.m_refProps.GetNameValuePairs();
      for (int i = 0; i < basePairs.Count; i++)
      {
        PropertyValuePair basePair = basePairs[i];
        PropertyValuePair refPair = refPairs[i];
        // Properties whose base value is null are not walked; a null base against a non-null
        // reference value marks the objects as different.
        if (basePair.PropertyInfo.TheObject == null && refPair.PropertyInfo.TheObject != null)
        {
          this.m_result.m_isSame = false;
        }
        else if (basePair.PropertyInfo.TheObject != null)
        {
          // Nested customization objects recurse through this call, so nested structures produce
          // nested sub-results.
          ICompareResult subResult = CompareObjectGenerator.GetCompareObject(basePair.PropertyInfo, refPair.PropertyInfo).Compare();
          if (!subResult.IsSame())
          {
            this.m_result.m_isSame = false;
            this.m_result.m_subResults.Add(subResult);
          }
        }
      }
      return this.m_result;
    }
  }
}

/*
 * Compares two unordered collections by matching elements regardless of position. Each element is
 * wrapped into ObjectProps and compared through CompareObjectGenerator. Usage flag lists record
 * which elements are already matched, so one element pairs with at most one partner. The first
 * pass reports unmatched base elements as removed and the second pass reports unmatched reference
 * elements as added; a difference in size is recorded separately.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ADMigrator
{
  public class CollectionObjectsCompare : ICompare
  {
    CollectionObjectsCompareResult m_result;
    private CollectionProperty m_baseArray;
    private CollectionProperty m_refArray;

    public CollectionObjectsCompare(CollectionProperty baseArray, CollectionProperty refArray)
    {
      m_result = new CollectionObjectsCompareResult(baseArray, refArray);
      m_baseArray = baseArray;
      m_refArray = refArray;
    }

    //only compare first found same item
    private static bool foundInArray(Object[] targets, Object obj, List<bool> foundList)
    {
      ObjectProps baseProp = ObjectPropsGenerator.GetObjectProps(obj.GetType(), obj);
      for (int i = 0; i < targets.Length; ++i)
      {
        if (foundList[i])
          continue;
        Object target = targets[i];
        ObjectProps targetProp = ObjectPropsGenerator.GetObjectProps(target.GetType(), target);

        bool same = CompareObjectGenerator.GetCompareObject(baseProp, targetProp).Compare().IsSame();
        if (same)
        {
          foundList[i] = true;
          return true;
        }
      }
      return false;
    }
    public ICompareResult Compare()
    {
      // The as cast gives null for a value that is not a collection, and checkIsListNumberSame
      // then reads Count on it.
      ICollection baseList = m_baseArray.TheObject as ICollection;
      ICollection refList = m_refArray.TheObject as ICollection;

      // Only records the counts; element matching still runs afterwards.
      checkIsListNumberSame(baseList, refList);
      Object[] baseArray = CustomizationUtility.CopyCollectionToArray(baseList);
      Object[] refArray = CustomizationUtility.CopyCollectionToArray(refList);

      List<bool> baseUsage = CustomizationUtility.MakeBoolList(baseList.Count, false);
      List<bool> refUsage = CustomizationUtility.MakeBoolList(refList.Count, false);

      for (int i = 0; i < baseArray.Length; ++i)
      {
        Object baseObj = baseArray[i];

        if (baseUsage[i])
        {
          continue;
        }

        ObjectProps baseObjProps = ObjectPropsGenerator.GetObjectProps(baseObj.GetType(), baseObj);
        bool baseFound = foundInArray(refArray, baseObj, refUsage);
        if (baseFound)
        {
          baseUsage[i] = true;
        }
        else
        {
          // An unmatched base element is kept as its ObjectProps so the dump can show its brief
          // string.
          m_result.RemovedObjects.Add(baseObjProps);
        }

      }

      // Reference elements not claimed in the first pass are matched against base elements that
      // are still unflagged; any element that finds no partner becomes an added object.
      for (int i = 0; i < refArray.Length; ++i)
      {
        Object refObj = refArray[i];
        if (refUsage[i])
        {
          continue;
        }
        ObjectProps refObjProps = ObjectPropsGenerator.GetObjectProps(refObj.GetType(), refObj);
        bool found = foundInArray(baseArray, refObj, baseUsage);
        if (found)
        {
          refUsage[i] = true;
        }
        else
        {
          m_result.AddedObjects.Add(refObjProps);
        }

      }



      return m_result;
    }
    /// <summary>
    /// Both counts are stored only when they differ; otherwise they stay 0.
    /// </summary>
    private void checkIsListNumberSame(ICollection baseList, ICollection refList)
    {
      if (baseList.Count != refList.Count)
      {
        m_result.m_CountDifferent = true;
        m_result.m_baseCount = baseList.Count;
        m_result.m_refCount = refList.Count;
      }
    }

  }
}

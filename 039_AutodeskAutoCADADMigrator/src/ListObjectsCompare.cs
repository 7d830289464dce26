/*
 * Compares two ordered lists position by position. getUnIgnorableObjects first filters each list,
 * dropping specific ribbon panel, ribbon tab and popup menu entries. If the filtered counts
 * differ, only the counts are recorded. Otherwise element i of one list is wrapped into
 * ObjectProps and compared with element i of the other through CompareObjectGenerator, and each
 * differing result is kept.
 */
using Autodesk.AutoCAD.ADMigrator;
using Autodesk.AutoCAD.Customization;
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ADMigrator
{
  public class ListObjectsCompare : ICompare
  {

    private ListProperty m_baseArray;
    private ListProperty m_refArray;
    private ListObjectsCompareResult m_result;
    public ListObjectsCompare(ListProperty baseArray, ListProperty refArray)
    {
      m_result = new ListObjectsCompareResult(baseArray, refArray);
      m_baseArray = baseArray;
      m_refArray = refArray;
    }
    public ICompareResult Compare()
    {
      // The as cast gives null for a value that is not a list, and getUnIgnorableObjects then
      // reads Count on it.
      IList baseList = m_baseArray.TheObject as IList;
      IList refList = m_refArray.TheObject as IList;

      var baseObjs = getUnIgnorableObjects(baseList);
      var refObjs = getUnIgnorableObjects(refList);

      // Returns early on a count mismatch, so no element differences are collected. For example, 5
      // kept entries against 4 reports only the two counts.
      if (baseObjs.Count != refObjs.Count)
      {
        m_result.m_CountDifferent = true;
        m_result.m_baseCount = baseObjs.Count;
        m_result.m_refCount = refObjs.Count;
        return m_result;
      }
      if (baseObjs.Count > 0)
      {
        //the following compare based on the assumption that
        //the index are some

        for (int i = 0; i < baseObjs.Count; ++i)
        {
          // The same index is assumed to hold the same entry, so an insertion shifts every later
          // pair and each shifted pair shows as a difference.
          var baseObj = baseObjs[i];
          var refObj = refObjs[i];

          ObjectProps baseProp = ObjectPropsGenerator.GetObjectProps(baseObj.GetType(), baseObj);
          ObjectProps refProp = ObjectPropsGenerator.GetObjectProps(refObj.GetType(), refObj);
          // GetCompareObject throws if the two elements wrap into different ObjectProps types.
          var result = CompareObjectGenerator.GetCompareObject(baseProp, refProp).Compare();
          if (!result.IsSame())
          {
            m_result.m_differences.Add(result);
          }
        }
      }
      return m_result;
    }

    /// <summary>
    /// Copies the list into a new List&lt;Object&gt;, skipping entries that match one of the
    /// filters below; each filter tests the wrapped object's runtime type.
    /// </summary>
    private List<Object> getUnIgnorableObjects(IList theList)
    {
      List<Object> objs = new List<Object>();
      for (int i = 0; i < theList.Count; ++i)
      {
        var checklist = theList[i];
        ObjectProps checkProp = ObjectPropsGenerator.GetObjectProps(checklist.GetType(), checklist);
        // Workspace ribbon panel references whose PanelId contains a dot are left out.
        if (checkProp.TheObject is Autodesk.AutoCAD.Customization.WSRibbonPanelSourceReference)
        {
          var wsRibbonPanelSourceRef = checkProp.TheObject as Autodesk.AutoCAD.Customization.WSRibbonPanelSourceReference;
          if (wsRibbonPanelSourceRef != null && wsRibbonPanelSourceRef.PanelId != null &&
              wsRibbonPanelSourceRef.PanelId.ToLower().Contains("."))
          {
            continue;
          }
        }
        // Ribbon panel references whose lower-cased PanelId contains the given text are left out.
        if (checkProp.TheObject is Autodesk.AutoCAD.Customization.RibbonPanelSourceReference)
        {
          var ribbonPanelSourceRef = checkProp.TheObject as Autodesk.AutoCAD.Customization.RibbonPanelSourceReference;
          if (ribbonPanelSourceRef != null && ribbonPanelSourceRef.PanelId != null &&
            ribbonPanelSourceRef.PanelId.ToLower().Contains("id_panellightsmr"))
          {
            continue;
          }
        }

        // Workspace ribbon tab references are kept only when their MenuGroup is acad, in any
        // letter case.
        if (checkProp.TheObject is Autodesk.AutoCAD.Customization.WSRibbonTabSourceReference)
        {
          var wsRibbonTabSourceRef = checkProp.TheObject as Autodesk.AutoCAD.Customization.WSRibbonTabSourceReference;
          if (wsRibbonTabSourceRef.MenuGroup.ToLower() != "acad")
          {
            continue;
          }
        }
        // Popup menu items whose ElementID begins with one of the listed prefixes are left out;
        // StartsWith is case-sensitive here, unlike the other filters.
        if (checkProp.TheObject is Autodesk.AutoCAD.Customization.PopMenuItem)
        {
          var popMenuItemSourceRef = checkProp.TheObject as Autodesk.AutoCAD.Customization.PopMenuItem;

          if (popMenuItemSourceRef != null && popMenuItemSourceRef.ElementID != null &&
            (popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0005") ||
            popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0006") ||
            popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0007") ||
            popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0008") ||
            popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0105") ||
            popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0106") ||
            popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0107") ||
            popMenuItemSourceRef.ElementID.StartsWith("PMI_PCSnap_0108")))
          {
            continue;
          }
        }
        // Entries that pass every filter keep their original order.
        objs.Add(checklist);
      }
      return objs;
    }
  }
}

/*
 * Static registry that gives each added ribbon item a sequential numeric ID, stored as a string,
 * and looks items up by that ID. The map is shared across the process, and no entry is ever
 * removed.
 */
using System.Collections.Generic;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

using Autodesk.RasterDesign.UI.Menus;
using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.Windows;
using Autodesk.AutoCAD.Colors;
using Autodesk.RasterDesign.Constants;

namespace Autodesk.RasterDesign.Ribbon
{
    class RDContMgd
    {
        #region API

        private static int m_ID = 0;

        private static Dictionary<string, IRDRibbonItem> contMap = new Dictionary<string, IRDRibbonItem>();

        public static void AddItem(IRDRibbonItem item)
        {
            // The counter is incremented before use, so the first item gets "1" and the second
            // gets "2".
            m_ID++;
            item.SetRDID(m_ID.ToString());
            contMap.Add(m_ID.ToString(), item);
        }

        public static IRDRibbonItem GetContByRDID(string rdID)
        {

            // An unknown ID returns null instead of throwing.
            if (contMap.ContainsKey(rdID))
            {
                return contMap[rdID];
            }

            return null;
        }

        #endregion
    }
}

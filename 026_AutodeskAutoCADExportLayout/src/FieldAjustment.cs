/*
 * Turns fields into plain text on objects that were cloned from a source database into a target
 * database. For each source id that the IdMapping knows, the source object is read only to learn
 * its type. The change is made on the mapped target id, inside a source transaction and a nested
 * target transaction.
 */
using System;
using Autodesk.AutoCAD.ExportLayout.Wrappers;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout
{
  internal class FieldAjustment
  {
    /// <summary>
    /// Converts the fields of the cloned objects in the target database into plain text
    /// </summary>
    public static void AdjustFieldText(Database sourceDb, Database targetDb, IdMapping idMap, ObjectIdCollection objectIdCollection)
    {
      using (Transaction srcTrans = sourceDb.TransactionManager.StartTransaction())
      {
        using (Transaction destTrans = targetDb.TransactionManager.StartTransaction())
        {
          foreach (ObjectId fieldId in objectIdCollection)
          {
            // Ids with no pair in the map are skipped, so objects that were not cloned are left
            // alone.
            if (idMap.Contains(fieldId))
            {
              IdPair fieldPair = idMap[fieldId];
              DBObject fieldSrc = srcTrans.GetObject(fieldId, OpenMode.ForRead, false, true);
              if (fieldSrc is Table)
              {
                FieldHelper.SingleObjectConvertFieldsToText(fieldPair.Value);
              }
              else if (fieldSrc is DBText)
              {
                // Text and MText are opened for write in the target only when the source copy
                // reports fields. If the target object is not of the same type, the as cast yields
                // null and nothing happens.
                if (fieldSrc.HasFields)
                {
                  DBText fieldDst = destTrans.GetObject(fieldPair.Value, OpenMode.ForWrite, false, true) as DBText;
                  if (!(fieldDst is null))
                  {
                    fieldDst.ConvertFieldToText();
                  }
                }
              }
              else if (fieldSrc is MText)
              {
                if (fieldSrc.HasFields)
                {
                  MText fieldDst = destTrans.GetObject(fieldPair.Value, OpenMode.ForWrite, false, true) as MText;
                  if (!(fieldDst is null))
                  {
                    fieldDst.ConvertFieldToText();
                  }
                }
              }
              else if (fieldSrc is MLeader || fieldSrc is Dimension)
              {
                FieldHelper.SingleObjectConvertFieldsToText(fieldPair.Value);
              }
            }
          }
          destTrans.Commit();
        }
        srcTrans.Commit();
      }
    }
  }
}

/*
 * Trims one entity to a boundary and records whether it was kept, erased, or replaced by new
 * objects appended to the given block table record. An accurate Trimmer result is used directly.
 * Otherwise the entity goes to PiecewiseTrimmer if its type allows, and is kept unchanged if not.
 * In every erased or replaced case the original entity is erased. The replacements stay in
 * NewObjects, which Dispose disposes unless a caller has cleared it.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.ExportLayout
{
  // Trims an entity to a boundary, falling back to exploding it and trimming the pieces
  sealed internal class TrimmedObjectSet : IDisposable
  {
    TrimStatus _status;
    DBObjectCollection _newObjects;

    internal void Obtain(Entity origEnt, Entity boundary, ViewportDataCache vpCache, Autodesk.AutoCAD.DatabaseServices.Transaction trans, BlockTableRecord msBtr, double customScale)
    {
      _newObjects = null;
      _status = TrimStatus.Retained;

      // Invisible entities are reported as Retained without any trimming.
      if (!origEnt.Visible)
      {
        return;
      }

      Trimmer trimmer = new Trimmer();
      trimmer.Trim(origEnt, boundary);
      if (trimmer.HasAccurateResults)
      {
        if (trimmer.EntityCompletelyInside)
        {
          _status = TrimStatus.Retained;
        }
        else if (trimmer.EntityCompletelyOutside)
        {
          origEnt.Erase();
          _status = TrimStatus.Erased;
        }
        else //normal checked trim result
        {
          _newObjects = new DBObjectCollection();
          // msBtr is opened for write to append the trim results and set back afterwards.
          msBtr.UpgradeOpen();
          foreach (DBObject obj in trimmer.TrimResultObjects)
          {
            _newObjects.Add(obj);
            // Only results without an owner are appended, added to the transaction and given the
            // original entity's properties; all results still go into _newObjects.
            if (DebugUtil.Verify(obj.OwnerId.IsNull))
            {
              Entity entity = obj as Entity;
              if (DebugUtil.Verify(entity != null))
              {
                msBtr.AppendEntity(entity);
                trans.AddNewlyCreatedDBObject(obj, true);
                MatchProperties.Match(entity, origEnt);
              }
            }
          }
          msBtr.DowngradeOpen();
          // Emptied so that disposing the trimmer does not reach objects now held in _newObjects.
          trimmer.TrimResultObjects.Clear();

          _status = TrimStatus.HaveNewObjects;
          origEnt.Erase();
        }
        trimmer.Dispose();
        return;
      }
      else
      {
        trimmer.Dispose(); //required - might have a TrimResultObjects object to delete
      }
      PiecewiseTrimmer piecewise = new PiecewiseTrimmer();
      if (!piecewise.CanExplodeToPieces(origEnt))
      {
        // Types that cannot be split leave the original untouched, even though the trimmer gave no
        // accurate answer.
        _status = TrimStatus.Retained;
        piecewise.Dispose();
        return;
      }
      piecewise.ExplodeAndTrim(origEnt, boundary, vpCache, trans, msBtr, customScale);
      if (piecewise.UnableToExplode)
      {
        _status = TrimStatus.Retained;
      }
      else if (piecewise.NoObjectsRemain)
      {
        origEnt.Erase();
        _status = TrimStatus.Erased;
      }
      else if (piecewise.AllObjectsRetained)
      {
        // No piece changed, so the exploded copies are erased and the original is kept.
        foreach (DBObject tempDbObject in piecewise.NewObjects)
        {
          tempDbObject.Erase();
        }
        _status = TrimStatus.Retained;
      }
      else
      {
        _newObjects = new DBObjectCollection();
        foreach (DBObject obj in piecewise.NewObjects)
        {
          _newObjects.Add(obj);
        }
        // Emptied before piecewise.Dispose so the moved pieces are not disposed with it.
        piecewise.NewObjects.Clear();
        origEnt.Erase();
        _status = TrimStatus.HaveNewObjects;
      }
      piecewise.Dispose();
    }

    internal bool Retained { get { return _status == TrimStatus.Retained; } }
    internal bool Erased { get { return _status == TrimStatus.Erased; } }
    //if Retained or Erased are true, HaveNewObjects must be false
    internal bool HaveNewObjects { get { return _status == TrimStatus.HaveNewObjects; } }
    internal DBObjectCollection NewObjects { get { return _newObjects; } }
    public void Dispose()
    {
      if (!(_newObjects is null))
      {
        foreach (DBObject obj in _newObjects)
        {
          if (!(obj is null)) //just a sanity check 
          {
            obj.Dispose();
          }
        }
        _newObjects.Dispose();
      }
    }
  }
}

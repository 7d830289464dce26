/*
 * Breaks an entity that could not be trimmed as a whole into pieces and trims each piece to a
 * boundary. ExplodeAndTrim first tries SmartExploder and falls back to collecting the drawn
 * geometry. Each visible piece then goes either to TrimmedObjectSet, which may call back into this
 * class, or to a plain containment test for types the trimmer is not used on. The outcome is one
 * of four states read through the boolean properties. The surviving pieces are kept in NewObjects,
 * which Dispose disposes unless a caller has cleared it.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Internal;
namespace Autodesk.AutoCAD.ExportLayout
{
  sealed internal class PiecewiseTrimmer : IDisposable
  {
    ExplodeStatus _status;
    DBObjectCollection _newObjects;

    internal void ExplodeAndTrim(Entity origEnt, Entity boundary, ViewportDataCache vpCache, Autodesk.AutoCAD.DatabaseServices.Transaction trans, BlockTableRecord msBtr, double customScale)
    {
      _newObjects = null;
      _status = ExplodeStatus.UnableToExplode;

      ObjectIdCollection explodeResultIds = null;
      SmartExploder explodeHelper = new SmartExploder();
      if (explodeHelper.CanExplode(origEnt))
      {
        if (DatabaseUtilities.IsTrueBlockReference(origEnt))
        {
          BlockReference blockRef = origEnt as BlockReference;
          // True block references are exploded with the custom scale; other explodable entities
          // use the plain overload.
          explodeHelper.ExplodeAndAppend(blockRef, customScale, true, true, true, true);
        }
        else
        {
          explodeHelper.ExplodeAndAppend(origEnt);
        }
        if (explodeHelper.Exploded)
        {
          explodeResultIds = explodeHelper.ExplodeResultIds;
        }
      }
      if (explodeResultIds is null)
      {
        // Drawn geometry is collected only when the entity is not a true block reference or its
        // block transform is uniformly scaled and orthogonal; otherwise the entity stays
        // unexploded.
        bool matrixIsOkay = true;
        if (DatabaseUtilities.IsTrueBlockReference(origEnt))
        {
          BlockReference origBlockRef = origEnt as BlockReference;
          if (origBlockRef is not null)
          {
            Matrix3d matrix = origBlockRef.BlockTransform;
            if (!matrix.IsUniscaledOrtho())
            {
              matrixIsOkay = false;
            }
          }
        }

        if (matrixIsOkay)
        {
          DrawnGeometryCollector collector = new DrawnGeometryCollector(origEnt, vpCache, boundary.Database);
          collector.GenerateAndAppend();
          explodeResultIds = collector.NewObjectIds;
        }
      }
      // A null or empty result from either route ends here with UnableToExplode and NewObjects
      // left null.
      if (explodeResultIds is null || explodeResultIds.Count < 1)
      {
        _status = ExplodeStatus.UnableToExplode;
        return;
      }
      // Trim the geometry to the boundary and store the results
      _newObjects = new DBObjectCollection();
      // Stays true only while every trimmed piece is kept whole; skipped non-entities and hidden
      // pieces don't clear it.
      bool allUnaltered = true;
      foreach (ObjectId explodedObjId in explodeResultIds)
      {
        DBObject newDbObj = trans.GetObject(explodedObjId, OpenMode.ForWrite, false, true);
        Entity newEnt = newDbObj as Entity;
        if (newEnt is null)
        {
          continue;
        }
        if (!newEnt.Visible)
        {
          continue;
        }
        if (TryUsingTrimmer(newEnt))
        {
          TrimmedObjectSet trimmedObject = new TrimmedObjectSet();
          trimmedObject.Obtain(newEnt, boundary, vpCache, trans, msBtr, customScale);
          if (trimmedObject.Retained)
          {
            _newObjects.Add(newDbObj);
          }
          else if (trimmedObject.Erased)
          {
            allUnaltered = false;
          }
          else
          {
            allUnaltered = false;
            foreach (DBObject obj in trimmedObject.NewObjects)
            {
              _newObjects.Add(obj);
            }
            // The pieces now belong to _newObjects, so the set's collection is emptied before
            // Dispose would dispose them.
            trimmedObject.NewObjects.Clear();
          }
          trimmedObject.Dispose(); //done, now dispose
        }
        else
        {
          // Pieces that TryUsingTrimmer rejects are never cut. They are erased only when the
          // containment test is accurate and places them fully outside, and kept whole otherwise.
          Trimmer simpleTrimmer = new Trimmer();
          simpleTrimmer.CheckContainment(newEnt, boundary);
          if (simpleTrimmer.HasAccurateResults && simpleTrimmer.EntityCompletelyOutside)
          {
            newEnt.Erase();
            allUnaltered = false;
          }
          else
          {
            _newObjects.Add(newDbObj);
          }
          simpleTrimmer.Dispose();
        }
      }
      // Example with three pieces: all kept whole gives AllObjectsRetained; one erased and two
      // kept gives ExplodedAndTrimmed with two objects; all erased gives NoObjects.
      if (_newObjects.Count < 1)
      {
        _status = ExplodeStatus.NoObjects;
        return;
      }
      else if (allUnaltered)
      {
        _status = ExplodeStatus.AllObjectsRetained;
        return;
      }
      _status = ExplodeStatus.ExplodedAndTrimmed;
    }

    internal bool TryUsingTrimmer(Entity ent)
    {
      return
        !(ent is DBText ||
        ent is MText ||
        ent is PolygonMesh ||
        ent is PolyFaceMesh ||
        ent is FeatureControlFrame ||
        ent is MLeader);
    }

    /// <summary>
    /// Checks whether an entity may be exploded and trimmed piece by piece
    /// </summary>
    /// <param name="ent">Entity to check</param>
    internal bool CanExplodeToPieces(Entity ent)
    {
      // Gates the piecewise route in TrimmedObjectSet. Besides the types TryUsingTrimmer excludes,
      // solids, traces, 3D bodies, surfaces, OLE frames, images, underlays, tables, gradient
      // hatches and invisible entities are never exploded here.
      return !(ent is DBText
        || ent is MText
        || ent is PolygonMesh
        || ent is PolyFaceMesh
        || ent is Solid
        || ent is Trace
        || ent is Solid3d
        || ent is Body
        || ent is Surface
        || ent is Ole2Frame
        || ent is RasterImage
        || ent is DwfReference
        || ent is DgnReference
        || ent is PdfReference
        || ent is Table
        || !ent.Visible
        || ent is Hatch hatch && hatch.IsGradient
        || ent is FeatureControlFrame
        || ent is MLeader);
    }
    internal bool NoObjectsRemain { get { return _status == ExplodeStatus.NoObjects; } }
    //if one of these are true, the others must be false
    internal bool UnableToExplode { get { return _status == ExplodeStatus.UnableToExplode; } }
    internal bool AllObjectsRetained { get { return _status == ExplodeStatus.AllObjectsRetained; } }
    internal bool ExplodedAndTrimmed { get { return _status == ExplodeStatus.ExplodedAndTrimmed; } }
    internal DBObjectCollection NewObjects { get { return _newObjects; } }
    public void Dispose()
    {
      if(!(_newObjects is null))
      {
        foreach (DBObject obj in _newObjects)
        {
          if(!(obj is null))//just a sanity check 
          {
                obj.Dispose();
          }
        }
        _newObjects.Dispose();
      }
    }
   }
  }

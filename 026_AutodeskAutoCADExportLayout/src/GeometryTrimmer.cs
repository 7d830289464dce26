using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.GraphicsInterface;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.ExportLayout
{
  /// <summary>
  /// Creates entities that are trimmed to a boundary (the viewport borders)
  /// </summary>
  sealed internal class GeometryTrimmer
  {
    /// <summary>
    /// Exactly one of the Retained, Replaced and Erased states holds after each call.
    /// </summary>
    TrimStatus _status;
    ObjectIdCollection _newObjectIds;

    /// <summary>
    /// Create new geometry that is trimmed to a boundary
    /// </summary>
    /// <remarks>
    /// If the object is entirely inside, it will be retained (but not erased)
    /// If the object is entirely outside, it will be erased (and Retained won't be set)
    /// Otherwise, new trimmed or exploded objects will be created
    /// </remarks>
    internal void RecursiveTrim(
      Entity origEnt, Entity boundary, ViewportDataCache vpCache, Autodesk.AutoCAD.DatabaseServices.Transaction trans,
      BlockTableRecord msBtr, double customScale, bool blockTrimResult)
    {
      // Reset first so an early return from the checks below reports the entity as retained.
      _status = TrimStatus.Retained;

      if (!DebugUtil.Verify(origEnt.Database == vpCache.SourceDbViewportId.Database))
        return; //this cannot happen, for debugging
      if (!DebugUtil.Verify(origEnt.Database == boundary.Database))
        return; //this cannot happen, for debugging

      // A new collection on every call, so ids from an earlier trim never leak into this result.
      _newObjectIds = new ObjectIdCollection();
      // Properties are captured before trimming, because trimming may erase the original entity.
      MatchProperties matchProperties = new MatchProperties(origEnt);

      using (
        TrimmedObjectSet trimSet = new TrimmedObjectSet())
      {
        trimSet.Obtain(origEnt, boundary, vpCache, trans, msBtr, customScale);

        if (trimSet.Retained)
        {
          _status = TrimStatus.Retained;
        }
        else if (trimSet.Erased)
        {
          _status = TrimStatus.Erased;
        }
        else
        {
          // A trimmed block reference is rebuilt as one anonymous block holding the pieces,
          // keeping it a single object.
          if (blockTrimResult && origEnt is BlockReference origBlockRef)
          {
            AnonymousBlockRefBuilder abrBuilder = new AnonymousBlockRefBuilder(origEnt.Database);
            if (abrBuilder.CreateAndInsertAnonymousBlock(trans, trimSet.NewObjects))
            {
              BlockReference newBlockRef = trans.GetObject(
                abrBuilder.NewBlockRefId, OpenMode.ForWrite, false, true) as BlockReference;
              // The original's xclip is carried over so the rebuilt reference is clipped the same
              // way.
              XClipCopier.TryCopyXClipDataForBlockReference(origEnt as BlockReference, newBlockRef);
              matchProperties.Apply(newBlockRef);
              _newObjectIds.Add(abrBuilder.NewBlockRefId);
            }
            else
            {
              // If the anonymous block cannot be built, the loose pieces are reported instead so
              // no geometry is lost.
              blockTrimResult = false;
            }
          }

          if (!blockTrimResult)
          {
            foreach (DBObject dbObj in trimSet.NewObjects)
            {
              _newObjectIds.Add(dbObj.Id);
            }
          }
          _status = TrimStatus.Replaced;
        }
      }
    }

    internal bool Retained { get { return _status == TrimStatus.Retained; } }
    internal bool Replaced { get { return _status == TrimStatus.Replaced; } }
    internal bool Erased { get { return _status == TrimStatus.Erased; } }
    //if one is true, the others are false
    internal ObjectIdCollection NewObjectIds { get { return _newObjectIds; } }
  }
}

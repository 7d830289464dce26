/*
 * Takes a snapshot of a viewport's view settings (target, direction, twist, front and back
 * clipping, perspective, scale, heights, number and visual style type) from either a Viewport
 * entity or a ViewportTableRecord, so later code reads plain values without opening the object
 * again. The id constructor opens the object itself and picks the matching Initialize by its
 * runtime type; the other two take an object already open. DrawnGeometryCollector passes the cache
 * to GiWorldDraw along with the entity. All values are fixed once built, since there are only
 * getters.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.GraphicsInterface;
using Viewport = Autodesk.AutoCAD.DatabaseServices.Viewport;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.ExportLayout
{
    internal sealed class ViewportDataCache
    {
        /// <summary>
        /// Throws NullObjectId for a null id, NullObjectPointer if nothing opens, and
        /// NotThatKindOfClass if the object is neither kind of viewport.
        /// </summary>
        internal ViewportDataCache(ObjectId viewportId)
        {
            if (viewportId.IsNull)
            {
                throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullObjectId, "Null viewport object id");
            }

            using (Transaction tr = viewportId.Database.TransactionManager.StartTransaction())
            {
                // Opened for read with erased objects excluded and forced open even on a locked
                // layer, so a viewport on a locked layer still loads.
                DBObject dbobj = tr.GetObject(viewportId, OpenMode.ForRead, false, true);
                if (dbobj == null)
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NullObjectPointer, "Unable to open viewport object");
                }

                // Both casts are tried because the id can name either a layout viewport entity or
                // a viewport table record.
                Viewport dbvp = dbobj as Viewport;
                ViewportTableRecord dbvtr = dbobj as ViewportTableRecord;
                if (dbvp != null)
                {
                    Initialize(dbvp);
                }
                else if (dbvtr != null)
                {
                    Initialize(dbvtr);
                }
                else
                {
                    throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotThatKindOfClass, "ObjectId not a viewport");
                }

                // Committed after reading only; the values are already copied into fields, so
                // nothing depends on the object staying open.
                tr.Commit();
            }
        }

        /// <summary>
        /// Null throws NotThatKindOfClass rather than a null-argument error; the object must
        /// already be open for read.
        /// </summary>
        internal ViewportDataCache(Viewport dbvp)
        {
            if (dbvp == null)
            {
                throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotThatKindOfClass, "Viewport object is null");
            }
            Initialize(dbvp);
        }

        internal ViewportDataCache(ViewportTableRecord dbvp)
        {
            if (dbvp == null)
            {
                throw new Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NotThatKindOfClass, "ViewportTableRecord object is null");
            }
            Initialize(dbvp);
        }

        /// <summary>
        /// Copies every view value from the entity, keeping the viewport's own Height apart from
        /// its ViewHeight, and reading its CustomScale.
        /// </summary>
        private void Initialize(Viewport dbvp)
        {
            _isViewportTableRecord = false;
            _sourceDbViewportId = dbvp.Id;
            _viewTarget = dbvp.ViewTarget;
            _viewDirection = dbvp.ViewDirection;
            _twistAngle = dbvp.TwistAngle;
            _frontClipOn = dbvp.FrontClipOn;
            _backClipOn = dbvp.BackClipOn;
            _frontClipDistance = dbvp.FrontClipDistance;
            _backClipDistance = dbvp.BackClipDistance;
            _perspectiveOn = dbvp.PerspectiveOn;
            _customScale = dbvp.CustomScale;
            _viewHeight = dbvp.ViewHeight;
            _height = dbvp.Height;
            _windowNumber = dbvp.Number;
            // The visual style is opened in a separate transaction, nested inside the id
            // constructor's transaction when called from there, and only its type is kept.
            using (Transaction tr = dbvp.Database.TransactionManager.StartTransaction())
            {
                DBVisualStyle dbvs = tr.GetObject(dbvp.VisualStyleId, OpenMode.ForRead) as DBVisualStyle;
                _vsType = dbvs.Type;
                tr.Commit();
            }
        }

        private void Initialize(ViewportTableRecord dbvtr)
        {
            _isViewportTableRecord = true;
            _sourceDbViewportId = dbvtr.Id;
            _viewTarget = dbvtr.Target;
            _viewDirection = dbvtr.ViewDirection;
            _twistAngle = dbvtr.ViewTwist;
            _frontClipOn = dbvtr.FrontClipEnabled;
            _backClipOn = dbvtr.BackClipEnabled;
            _frontClipDistance = dbvtr.FrontClipDistance;
            _backClipDistance = dbvtr.BackClipDistance;
            _perspectiveOn = dbvtr.PerspectiveEnabled;
            // No scale is read from a table record, so custom scale is fixed at 1.0 and both
            // heights take the record's Height; for a record of Height 10, ViewHeight and Height
            // both read 10.
            _customScale = 1.0;
            _viewHeight = dbvtr.Height;
            _height = dbvtr.Height;
            _windowNumber = dbvtr.Number;
            using (Transaction tr = dbvtr.Database.TransactionManager.StartTransaction())
            {
                DBVisualStyle dbvs = tr.GetObject(dbvtr.VisualStyleId, OpenMode.ForRead) as DBVisualStyle;
                _vsType = dbvs.Type;
                tr.Commit();
            }
        }

        /// <summary>
        /// True only when built from a ViewportTableRecord, in which case CustomScale is the fixed
        /// 1.0 rather than a read value.
        /// </summary>
        internal bool IsViewportTableRecord
        {
            get
            {
                return _isViewportTableRecord;
            }
        }

        internal ObjectId SourceDbViewportId
        {
            get
            {
                return _sourceDbViewportId;
            }
        }

        internal Point3d ViewTarget
        {
            get
            {
                return _viewTarget;
            }
        }

        internal Vector3d ViewDirection
        {
            get
            {
                return _viewDirection;
            }
        }

        internal double TwistAngle
        {
            get
            {
                return _twistAngle;
            }
        }

        internal bool FrontClipOn
        {
            get
            {
                return _frontClipOn;
            }
        }

        internal bool BackClipOn
        {
            get
            {
                return _backClipOn;
            }
        }
        internal double FrontClipDistance
        {
            get
            {
                return _frontClipDistance;
            }
        }
        internal double BackClipDistance
        {
            get
            {
                return _backClipDistance;
            }
        }
        internal bool PerspectiveOn
        {
            get
            {
                return _perspectiveOn;
            }
        }
        internal double CustomScale
        {
            get
            {
                return _customScale;
            }
        }
        /// <summary>
        /// For a Viewport entity this is its ViewHeight; for a table record it equals Height.
        /// </summary>
        internal double ViewHeight
        {
            get
            {
                return _viewHeight;
            }
        }
        /// <summary>
        /// For a Viewport entity this is the entity's own Height, distinct from ViewHeight.
        /// </summary>
        internal double Height
        {
            get
            {
                return _height;
            }
        }
        internal int WindowNumber
        {
            get
            {
                return _windowNumber;
            }
        }

        /// <summary>
        /// The type of the visual style named by the viewport, read once at construction.
        /// </summary>
        internal VisualStyleType VisualStyleType
        {
            get
            {
                return _vsType;
            }
        }

        private bool _isViewportTableRecord;
        private ObjectId _sourceDbViewportId;
        private Point3d _viewTarget;
        private Vector3d _viewDirection;
        private double _twistAngle;
        private bool _frontClipOn;
        private bool _backClipOn;
        private double _frontClipDistance;
        private double _backClipDistance;
        private bool _perspectiveOn;
        private double _customScale;
        private double _viewHeight;
        private double _height;
        private int _windowNumber;
        private VisualStyleType _vsType;
    }
}

/*
 * Carries the state gathered for one exported viewport: ids of the source viewport, its
 * non-rectangular clip object and that clip's copy, the boundary made in the target, flags for
 * that boundary, a transform and two scales, the source view direction and twist, and two
 * collections of source object ids, one to clone and one to draw. Every value except the
 * paper-space flag can be set after construction. Disposing it releases whichever of the two id
 * collections exist.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.ExportLayout
{
    internal sealed class ExportedViewportData : IDisposable
    {
        /// <summary>
        /// Starts with ObjectId.Null for every id, a visible, non-temporary boundary, an identity
        /// transform, custom and annotation scales of 1.0, a view direction along +Z and zero
        /// twist; the paper-space flag given here cannot change later.
        /// </summary>
        internal ExportedViewportData(bool isPs)
        {
            _sourceViewportId = ObjectId.Null;
            _sourceVpNonRectClipObjId = ObjectId.Null;
            _targetVpBoundaryId = ObjectId.Null;
            _targetVpBoundaryIsTemporary = false;
            _viewportIsPaperspace = isPs;
            _viewportTransform = Matrix3d.Identity;
            _viewportCustomScale = 1.0;
            // The clone collection is created empty here but the draw collection is not, so
            // SourceObjectIdsForDraw reads null until a caller assigns one.
            _sourceObjectIdsForClone = new ObjectIdCollection();
            _boundaryIsInvisible = false;
            _clonedVpNonRectClipObjId = ObjectId.Null;
            _viewportAnnotationScale = 1.0;
            _viewDirection = new Vector3d(0.0, 0.0, 1.0);
            _viewTwistAngle = 0.0;
        }

        internal ObjectId SourceViewportId
        {
            get
            {
                return _sourceViewportId;
            }
            set
            {
                _sourceViewportId = value;
            }
        }

        internal ObjectId SourceVpClipObjectId
        {
            get
            {
                return _sourceVpNonRectClipObjId;
            }
            set
            {
                _sourceVpNonRectClipObjId = value;
            }
        }

        internal ObjectId TargetVpBoundaryId
        {
            get
            {
                return _targetVpBoundaryId;
            }
            set
            {
                _targetVpBoundaryId = value;
            }
        }

        internal bool IsBoundaryInvisible
        {
            get
            {
                return _boundaryIsInvisible;
            }
            set
            {
                _boundaryIsInvisible = value;
            }
        }


        internal ObjectId ClonedVpNonRectClipObjId
        {
            get
            {
                return _clonedVpNonRectClipObjId;
            }
            set
            {
                _clonedVpNonRectClipObjId = value;
            }
        }

        internal bool TargetVpBoundaryIsTemporary
        {
            get
            {
                return _targetVpBoundaryIsTemporary;
            }
            set
            {
                _targetVpBoundaryIsTemporary = value;
            }
        }

        /// <summary>
        /// Read-only: fixed by the constructor argument, unlike every other value here.
        /// </summary>
        internal bool IsPaperspace
        {
            get
            {
                return _viewportIsPaperspace;
            }
        }

        internal Matrix3d ViewportTransform
        {
            get
            {
                return _viewportTransform;
            }
            set
            {
                _viewportTransform = value;
            }
        }

        internal double SourceViewportCustomScale
        {
            get
            {
                return _viewportCustomScale;
            }
            set
            {
                _viewportCustomScale = value;
            }
        }

        internal double SourceViewportAnnotationScale
        {
            get
            {
                return _viewportAnnotationScale;
            }
            set
            {
                _viewportAnnotationScale = value;
            }
        }

        internal Vector3d SourceViewDirection
        {
            get { return _viewDirection; }
            set { _viewDirection = value; }
        }

        internal double SourceViewTwistAngle
        {
            get
            {
                return _viewTwistAngle;
            }
            set
            {
                _viewTwistAngle = value;
            }
        }

        internal ObjectIdCollection SourceObjectIdsForClone
        {
            get
            {
                return _sourceObjectIdsForClone;
            }
            // Assigning replaces the reference only; the collection held before is not disposed
            // here, so whoever replaces it must release the old one.
            set
            {
                _sourceObjectIdsForClone = value;
            }
        }

        internal ObjectIdCollection SourceObjectIdsForDraw
        {
            get
            {
                return _sourceObjectIdsForDraw;
            }
            set
            {
                _sourceObjectIdsForDraw = value;
            }
        }

        //  IDisposable interface implementation
        public void Dispose()
        {
            // Both checks are needed: the draw collection may never have been set, and either
            // property may have been assigned null.
            if (_sourceObjectIdsForClone != null)
                _sourceObjectIdsForClone.Dispose();
            if (_sourceObjectIdsForDraw != null)
                _sourceObjectIdsForDraw.Dispose();
        }

        /// <summary>
        /// Id of the viewport the data was taken from; ObjectId.Null until set.
        /// </summary>
        ObjectId _sourceViewportId;
        ObjectId _sourceVpNonRectClipObjId;
        ObjectId _targetVpBoundaryId;
        bool _boundaryIsInvisible;
        ObjectId _clonedVpNonRectClipObjId;
        bool _targetVpBoundaryIsTemporary;
        bool _viewportIsPaperspace;
        Matrix3d _viewportTransform;
        double _viewportCustomScale;
        double _viewportAnnotationScale;
        Vector3d _viewDirection;
        double _viewTwistAngle;

        /// <summary>
        /// Released by Dispose, so neither collection should be used after this object is disposed.
        /// </summary>
        ObjectIdCollection _sourceObjectIdsForClone;
        ObjectIdCollection _sourceObjectIdsForDraw;
    }
}

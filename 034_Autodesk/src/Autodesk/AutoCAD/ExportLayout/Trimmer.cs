using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using ModuleLoading;

namespace Autodesk.AutoCAD.ExportLayout
{
    public sealed partial class Trimmer : IDisposable
    {
        /// <summary>
        /// OnBoundary means the boxes overlap, so the bounding-box test alone cannot decide
        /// containment.
        /// </summary>
        private enum Containment
        {
            InsideBoundary,
            OnBoundary,
            OutsideBoundary
        }

        private bool _trimSucceeded;

        private Containment _containment;

        private DBObjectCollection? _trimmedResults;

        public bool HasAccurateResults => _trimSucceeded;

        public DBObjectCollection? TrimResultObjects => _trimmedResults;

        public bool EntityCompletelyInside => _containment == Containment.InsideBoundary;

        public bool EntityOnBoundary => _containment == Containment.OnBoundary;

        public bool EntityCompletelyOutside => _containment == Containment.OutsideBoundary;

        /// <summary>
        /// Resets any earlier result first; only a clear inside or outside result from the bounding
        /// boxes counts as accurate.
        /// </summary>
        public void CheckContainment(Entity? ent, Entity? boundary)
        {
            // This throws if called after Dispose, because the collection is set to null at that
            // point.
            _trimmedResults.Clear();
            _trimSucceeded = false;
            // OnBoundary with _trimSucceeded false is the default result when the boxes neither
            // separate nor nest.
            _containment = Containment.OnBoundary;
            Containment num = CheckBoundingBoxContainment(ent, boundary);
            if (num == Containment.OutsideBoundary)
            {
                _trimSucceeded = true;
                _containment = Containment.OutsideBoundary;
            }
            else if (num == Containment.InsideBoundary)
            {
                _trimSucceeded = true;
                _containment = Containment.InsideBoundary;
            }
        }

        /// <summary>
        /// Disposes each contained object before the collection itself, since disposing the
        /// collection alone does not dispose its members.
        /// </summary>
        private void ReleaseTrimmedResults()
        {
            if (_trimmedResults != null)
            {
                for (int i = 0; i < _trimmedResults.Count; i++)
                {
                    DBObject val = _trimmedResults[i];
                    if (val != null)
                    {
                        val.Dispose();
                    }
                }
                _trimmedResults.Dispose();
                // Setting the field to null makes a second Dispose call do nothing.
                _trimmedResults = null;
            }
        }

        protected void Dispose(bool disposing)
        {
            if (disposing)
            {
                ReleaseTrimmedResults();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
            GC.KeepAlive(this);
        }

        public Trimmer()
        {
            _trimSucceeded = false;
            // Until CheckContainment runs, EntityCompletelyInside reports true while
            // HasAccurateResults reports false.
            _containment = Containment.InsideBoundary;
            _trimmedResults = new DBObjectCollection();
        }
    }
}

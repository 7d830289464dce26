/*
 * Holds the native pointer returned by Module1.xx in the private constructor, so instances come
 * only from NewIterator. DeleteIterator hands that pointer to Module1.xy and ignores a null
 * iterator.
 */
using System;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class ClassIterator
    {
        /// <summary>
        /// Each value is its own bit, so the options can be combined.
        /// </summary>
        [Flags]
        public enum Flags
        {
            AllClasses = 1,
            CustomClasses = 2,
            ProxyClasses = 4
        }

        private unsafe AcDbClassIterator* _unmgdClassIter;

        public static ClassIterator NewIterator()
        {
            return new ClassIterator();
        }

        public static unsafe void DeleteIterator(ClassIterator iter)
        {
            if (iter != null)
            {
                Module1.xy(iter._unmgdClassIter);
            }
        }

        private unsafe ClassIterator()
        {
            _unmgdClassIter = Module1.xx();
            GC.KeepAlive(this);
        }
    }
}

/*
 * Holds, for one block table record id, three id collections: custom objects, native objects, and
 * block references that contain custom objects. The collections start empty and can be replaced
 * wholesale through their setters; this class does no classification itself. HasCustomObjects
 * reports whether either custom list is non-empty.
 */
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    /// Holds the custom and native objects of a block table record.
    /// </summary>
    internal class BlockTableRecordData
    {
        #region member variables
        /// <summary>
        /// Defaults to ObjectId.Null, but the only constructor always overwrites it, even when
        /// passed a null id.
        /// </summary>
        private ObjectId _btrId = ObjectId.Null;
        private ObjectIdCollection _customObjects = new ObjectIdCollection();
        private ObjectIdCollection _nativeObjects = new ObjectIdCollection();
        private ObjectIdCollection _blockReferencesWithCustomObjects = new ObjectIdCollection();
        #endregion

        #region constructor & destructor
        public BlockTableRecordData(ObjectId btrId)
        {
            _btrId = btrId;
        }
        #endregion

        #region properties
        /// <summary>
        /// Gets the id of the block table record.
        /// </summary>
        internal ObjectId BlockTableRecordId
        {
            get { return _btrId; }
        }

        internal ObjectIdCollection CustomObjects
        {
            // The setter swaps the whole collection, so code still holding the earlier instance
            // keeps the old one.
            set { _customObjects = value; }
            get { return _customObjects; }
        }

        internal ObjectIdCollection NativeObjects
        {
            set { _nativeObjects = value; }
            get { return _nativeObjects; }
        }

        internal ObjectIdCollection BlockReferencesWithCustomObject
        {
            set { _blockReferencesWithCustomObjects = value; }
            get { return _blockReferencesWithCustomObjects; }
        }

        internal bool HasCustomObjects
        {
            // Native objects are ignored here; for example, 3 native objects, 0 custom objects and
            // 1 block reference with custom objects yields true.
            get { return _blockReferencesWithCustomObjects.Count > 0 || CustomObjects.Count > 0; }
        }
        #endregion
    }
}

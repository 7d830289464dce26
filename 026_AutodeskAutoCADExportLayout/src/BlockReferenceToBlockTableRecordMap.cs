using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.ExportLayout
{
    /// <summary>
    ///  Class to map a block reference to its block table record. This class is used to 
    ///  do additional operation for fonts/blocks for a given block reference.
    ///
    /// It stores mapping between new block table record that belongs to current cloned objects database
    /// to its corresponding block reference that belongs to source database.
    /// </summary>

    class BlockReferenceToBlockTableRecordMap
    {
        /// <summary>
        /// The block reference and old record belong to the source database; the new record belongs
        /// to the cloned database, so ids from the two sides must not be mixed in one transaction.
        /// </summary>
        ObjectId _blockReferenceId;
        ObjectId _oldBlockTableRecordId;
        ObjectId _newBlockTableRecordId;

        /// <summary>
        ///  Constructor initializing block reference id and corresponding block table record id.
        /// </summary>
        /// 
        /// <param name="brId"> ObjectId for the block reference</param>
        /// <param name="oldBTRId"> ObjectId of old block table record</param>

        public BlockReferenceToBlockTableRecordMap(ObjectId brId, ObjectId oldBTRId)
        {
            // Only the source-side ids are fixed here; the new record id is filled in later
            // through the setter.
            _blockReferenceId = brId;
            _oldBlockTableRecordId = oldBTRId;
        }


        ///<value> 
        ///  Get necessary information about block reference
        ///</value>

        public ObjectId BlockReferenceId
        {
            get { return _blockReferenceId; }
        }


        ///<value>
        ///  Get necessary information about old BlockTableRecord
        ///</value>

        public ObjectId OldBlockTableRecordId
        {
            get { return _oldBlockTableRecordId; }
        }


        ///<value>
        ///  Get/Set necessary information about new BlockTableRecord
        /// </value>

        public ObjectId NewBlockTableRecordId
        {
            // Stays ObjectId.Null until a caller assigns it, so readers must check IsNull before
            // using the new record.
            set { _newBlockTableRecordId = value; }
            get { return _newBlockTableRecordId; }
        }
    }
}

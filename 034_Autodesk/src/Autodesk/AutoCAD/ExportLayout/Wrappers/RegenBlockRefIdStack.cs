using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class RegenBlockRefIdStack
    {
        private static readonly Stack<ObjectId> _ids = new Stack<ObjectId>();

        /// <summary>
        /// The block reference whose contents are being drawn (the innermost one), or null.
        /// </summary>
        public static ObjectId Current => _ids.Count == 0 ? ObjectId.Null : _ids.Peek();

        public static void Push(ObjectId blockRefId)
        {
            _ids.Push(blockRefId);
        }

        public static void Pop()
        {
            _ids.Pop();
        }
    }
}

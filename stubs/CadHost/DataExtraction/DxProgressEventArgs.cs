// Stand-in for the CAD system: the progress of an extraction over its drawings; the handler may cancel it.
using System;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxProgressEventArgs : EventArgs
    {
        internal DxProgressEventArgs(string fileName, int curFileNum, int totalFileNum)
        {
            FileName = fileName;
            CurFileNum = curFileNum;
            TotalFileNum = totalFileNum;
        }

        public string FileName { get; }

        public int CurFileNum { get; }

        public int TotalFileNum { get; }

        /// <summary>Set when a block's inserts are scaled unevenly (the stand-in's inserts never are).</summary>
        public bool NonUniformBlock { get; set; }

        public bool CancelExport { get; set; }
    }
}

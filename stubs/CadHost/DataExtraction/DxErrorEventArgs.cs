// Stand-in for the CAD system: an error of an extraction on one drawing.
using System;

namespace Autodesk.AutoCAD.DataExtraction
{
    public sealed class DxErrorEventArgs : EventArgs
    {
        internal DxErrorEventArgs(string fileName, string message)
        {
            FileName = fileName;
            Message = message;
        }

        public string FileName { get; }

        public string Message { get; }
    }
}

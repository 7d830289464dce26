// Stand-in for the CAD system: a file that the host is about to open or has closed; a handler of the
// open may veto it.
namespace Autodesk.AutoCAD.Runtime
{
    public sealed class FileOperationsEventArgs : System.EventArgs
    {
        public enum VetoStatusType
        {
            None = 0,
            VetoRead = 1,
        }

        internal FileOperationsEventArgs(string filePath, bool readOnly, bool knownToBeUnmodified)
        {
            FilePath = filePath;
            ReadOnly = readOnly;
            KnownToBeUnmodified = knownToBeUnmodified;
        }

        public string FilePath { get; }
        public bool ReadOnly { get; }
        /// <summary>The stand-in opens drawings, not their external references.</summary>
        public bool ReferenceFile => false;
        public bool ReloadPrimary => false;
        public bool KnownToBeUnmodified { get; }
        public VetoStatusType VetoStatus { get; private set; }

        public void Veto(VetoStatusType status)
        {
            VetoStatus = status;
        }
    }
}

// Stand-in for the CAD system: a handler of the host's file operations.
namespace Autodesk.AutoCAD.Runtime
{
    public delegate void FileOperationsEventHandler(FileOperationsEventArgs e);
}

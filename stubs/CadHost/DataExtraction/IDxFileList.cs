// Stand-in for the CAD system: the drawings (and folders of drawings) that an extraction reads.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxFileList
    {
        IDxFileReference[] Files { get; }

        IDxFolder[] Folders { get; }

        void AddFile(IDxFileReference file);

        void AddFolder(IDxFolder folder);

        void RemoveFile(IDxFileReference file);

        void RemoveFolder(IDxFolder folder);
    }
}

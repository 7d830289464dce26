// Stand-in for the CAD system: a drawing that an extraction reads, as a template names it.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxFileReference
    {
        /// <summary>The drawing's full path, a relative reference taken from rootPath (else from the folder it was made from, as a template keeps both); "" when there is no such file or folder.</summary>
        string Resolve(string rootPath);
    }
}

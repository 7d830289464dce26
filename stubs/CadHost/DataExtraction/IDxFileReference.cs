// Stand-in for the CAD system: a drawing that an extraction reads, as a template names it.
namespace Autodesk.AutoCAD.DataExtraction
{
    public interface IDxFileReference
    {
        /// <summary>The drawing's full path, a relative reference taken from rootPath.</summary>
        string Resolve(string rootPath);
    }
}

// Stand-in for the CAD system: its material library reader. The host's material library format is not
// rebuilt: a library names no dependency files here, and updating them changes nothing.
using System.Collections.Specialized;

namespace Autodesk.Autocad.MaterialLibrary.Serialization
{
    public static class MaterialLibraryParser
    {
        public static StringCollection GetDependencyFiles(string libraryFile)
        {
            return new StringCollection();
        }

        public static void UpdateDependencyFiles(string libraryFile, string[] oldFiles, string[] newFiles)
        {
        }
    }
}

using System.Collections.Generic;
using System.Collections.Specialized;

namespace Autodesk.AutoCAD.CustomMigrator
{
    /// <summary>
    /// The settings of a product exported to a file (root element DataFileRoot, read by
    /// DataFileSerializationReader): the product, its registry nodes, environment variables, loose
    /// files and material libraries.
    /// </summary>
    public class DataFile
    {
        public string RegRootKey;
        public string ProductName;
        public string Version;
        public string ProductID;
        public string ProductTag;
        public string Language;
        public string Culture;
        public List<RegEntry> RegNodes = new List<RegEntry>();
        public Dictionary<string, string> EnvVars = new Dictionary<string, string>();
        public StringCollection LooseFiles = new StringCollection();
        public MatLibFilePackage MaterialLibraryFiles;
    }
}

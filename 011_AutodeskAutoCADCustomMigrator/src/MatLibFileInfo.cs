using System;
using System.Xml.Serialization;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using StringCollection = System.Collections.Specialized.StringCollection;
    using System.Collections.Specialized;
    using DBG = System.Diagnostics.Debug;

    /// <summary>
    /// Represents the material library object which contains the full path to the library and all its dependencies.
    /// </summary>
    [Serializable]
    public class MatLibFileInfo : ICloneable
    {
        /// <summary>
        /// Gets or sets the path.
        /// </summary>
        /// <value>The path.</value>
        [XmlElement]
        public string Path { get; set; }

        /// <summary>
        /// Gets or sets the dependency files.
        /// </summary>
        /// <value>The dependency files.</value>
        public StringCollection DependencyFiles { get; set; }

        /// <summary>
        /// Initializes a new instance of the MatLibFileInfo class.
        /// </summary>
        public MatLibFileInfo()
        {
            this.DependencyFiles = new StringCollection();
        }

        /// <summary>
        /// Represents the method to resolve dependency files.
        /// </summary>
        /// <param name="file">The file.</param>
        /// <returns></returns>
        private string DefaultFileResolver(string file)
        {
            if (!System.IO.File.Exists(file))
            {
                // return an empty string will lead to exclusion of the file.
                return string.Empty;
            }

            return file;
        }

        /// <summary>
        /// Gets the dependency files.
        /// </summary>
        /// <param name="fileResolver">The file resolver.</param>
        /// <returns></returns>
        protected void GetDependencyFiles(Func<string, string> fileResolver)
        {
            if (fileResolver == null)
                fileResolver = this.DefaultFileResolver;

            var refFiles = MatLibUtil.GetDependencyFilesFromMatLib(this.Path);
            foreach (string refFile in refFiles)
            {
                string file = fileResolver(refFile);
                if (!string.IsNullOrEmpty(file))
                    this.DependencyFiles.Add(file);
            }
        }

        #region ICloneable Members

        /// <summary>
        /// Creates a new object that is a copy of the current instance.
        /// </summary>
        /// <returns>
        /// A new object that is a copy of this instance.
        /// </returns>
        public virtual object Clone()
        {
            object obj = Activator.CreateInstance(this.GetType());
            MatLibFileInfo lib = obj as MatLibFileInfo;
            lib.CopyProperties(this);
            return lib;
        }

        /// <summary>
        /// Copies the properties.
        /// </summary>
        /// <param name="lib">The lib.</param>
        protected virtual void CopyProperties(MatLibFileInfo lib)
        {
            this.Path = lib.Path;
            foreach (string item in lib.DependencyFiles)
                this.DependencyFiles.Add(item);
        }

        #endregion ICloneable Members
    }
}

using System;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using StringCollection = System.Collections.Specialized.StringCollection;

    /// <summary>
    /// Represents a user material library with dependency files and profile settings.
    /// </summary>
    [Serializable]
    public class UserMatLibFileInfo : MatLibFileInfo
    {
        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the profiles.
        /// </summary>
        /// <value>The profiles.</value>
        public StringCollection Profiles { get; set; }

        /// <summary>
        /// Initializes a new instance of the UserMatLibFileInfo class.
        /// </summary>
        public UserMatLibFileInfo()
        {
            this.Profiles = new StringCollection();
        }

        /// <summary>
        /// Creates an object from the user material library.
        /// </summary>
        /// <param name="entry">The user material library.</param>
        /// <param name="profileName">Name of the profile.</param>
        /// <param name="fileResolver">The method to resolve dependency files.</param>
        /// <returns></returns>
        public static UserMatLibFileInfo CreateFrom(UserMatLibEntry entry, string profileName, Func<string, string> fileResolver)
        {
            UserMatLibFileInfo libFile = new UserMatLibFileInfo()
            {
                Path = entry.Path,
                Name = entry.Name,
                Profiles = { 
                    profileName,
                },
            };

            libFile.GetDependencyFiles(fileResolver);

            return libFile;
        }

        #region ICloneable Members

        /// <summary>
        /// Copies the properties.
        /// </summary>
        /// <param name="lib">The lib.</param>
        protected override void CopyProperties(MatLibFileInfo lib)
        {
            base.CopyProperties(lib);
            UserMatLibFileInfo userLib = lib as UserMatLibFileInfo;
            this.Name = userLib.Name;
            foreach (string item in userLib.Profiles)
                this.Profiles.Add(item);
        }

        #endregion
    }
}

using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using StringCollection = System.Collections.Specialized.StringCollection;

    /// <summary>
    /// Represents all material libraries to be exported or imported.
    /// </summary>
    [XmlRoot("MaterialLibraries")]
    public class MatLibFilePackage
    {
        /// <summary>
        /// The XML tag.
        /// </summary>
        public const string XML_TAG = "MaterialLibraries";

        /// <summary>
        /// Gets or sets the user material libraries.
        /// </summary>
        /// <value>The user material libraries.</value>
        public List<UserMatLibFileInfo> UserMaterialLibraries { get; set; }

        /// <summary>
        /// Gets or sets my fav material library.
        /// </summary>
        /// <value>My fav material library.</value>
        public MyFavMatLibFileInfo MyFavMaterialLibrary { get; set; }

        /// <summary>
        /// Initializes a new instance of the MatLibFilePackage class.
        /// </summary>
        public MatLibFilePackage()
        {
            this.UserMaterialLibraries = new List<UserMatLibFileInfo>();
        }

        /// <summary>
        /// Adds a user material library to the collection.
        /// </summary>
        /// <param name="item">The item.</param>
        public void AddUserMatLib(UserMatLibFileInfo item)
        {
            this.UserMaterialLibraries.Add(item);
        }

        /// <summary>
        /// Determines whether the package contains the specified material library file.
        /// </summary>
        /// <param name="matLibFile">The mat lib file.</param>
        /// <returns>
        /// 	<c>true</c> if the package contains the specified mat lib file; otherwise, <c>false</c>.
        /// </returns>
        public bool Contains(string matLibFile)
        {
            return this.GetUserLibraryByPath(matLibFile) != null;
        }

        /// <summary>
        /// Gets the user library object by path in the collection.
        /// </summary>
        /// <param name="matLibFile">The mat lib file.</param>
        /// <returns>The object with specified path in the collection. If it is not found, null is returned.</returns>
        public UserMatLibFileInfo GetUserLibraryByPath(string matLibFile)
        {
            foreach (UserMatLibFileInfo item in this.UserMaterialLibraries)
            {
                if (item.Path.Equals(matLibFile, StringComparison.InvariantCultureIgnoreCase))
                    return item;
            }

            return null;
        }
    }
}

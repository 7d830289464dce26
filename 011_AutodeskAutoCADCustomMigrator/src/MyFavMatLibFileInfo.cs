using System;

namespace Autodesk.AutoCAD.CustomMigrator
{
    using StringCollection = System.Collections.Specialized.StringCollection;

    /// <summary>
    /// Represents the favorite material library with its dependency files.
    /// </summary>
    [Serializable]
    public class MyFavMatLibFileInfo : MatLibFileInfo
    {
        /// <summary>
        /// Creates an object from the material library.
        /// </summary>
        /// <param name="matLibFile">The mat lib file.</param>
        /// <param name="fileResolver">The method to resolve dependency files.</param>
        /// <returns></returns>
        public static MyFavMatLibFileInfo CreateFrom(string matLibFile, Func<string, string> fileResolver)
        {
            MyFavMatLibFileInfo info = new MyFavMatLibFileInfo()
            {
                Path = matLibFile,
            };

            info.GetDependencyFiles(fileResolver);
            return info;
        }
    }
}

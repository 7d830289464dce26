using System.IO;
using System.Reflection;

namespace Galtarix.SAL.Common
{
    public static class FileResourceExtractor
    {
        /// <summary>The folder this assembly was loaded from (its code base, not a shadow copy).</summary>
        public static string GetCodeBasePath()
        {
            return Path.GetDirectoryName(new System.Uri(Assembly.GetExecutingAssembly().CodeBase).LocalPath);
        }
    }
}

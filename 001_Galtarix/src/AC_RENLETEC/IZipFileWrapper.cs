/*
 * Declares a COM-visible dual interface whose one method takes a source directory name and a
 * destination archive file name.
 */
using System.Runtime.InteropServices;

namespace AC_RENLETEC
{
    [ComVisible(true)]
    [Guid("4C571E7B-F482-4F6B-89A4-673DCD78E6A6")]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IZipFileWrapper
    {
        void CreateFromDirectory(string sourceDirectoryName, string destinationArchiveFileName);
    }
}

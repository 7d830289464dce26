using System;
using System.IO;
using System.Drawing.Imaging;
using Microsoft.WindowsAPICodePack.Shell;

namespace CollaborationInterop.Shell
{
    /// <summary>
    /// Create a thumbnail of the file
    /// </summary>
    public static class ThumbnailProvider
    {
        /// <summary>
        /// Returns thumbnail based on the sent in parameters
        /// </summary>
        /// <param name="fileName">
        /// Full file path of the file
        /// </param>
        /// <returns>
        /// returns string which is Base64 representation of the thumbnail
        /// </returns>
        public static string GetThumbnail(string fileName)
        {
            // Every early exit and failure returns the empty string, never null.
            string base64String = string.Empty;

            if (string.IsNullOrEmpty(fileName))
            {
                return base64String;
            }

            //If the OSVersion is < 6, the IShellItem2 used in the code is not supported so returns an empty string
            if (Environment.OSVersion.Version.Major < 6)
            {
                return base64String;
            }
            IShellItem2 shellItem;
            // This must be the interface id matching the IShellItem2 out parameter.
            Guid guid = new Guid("7E9FB0D3-919F-4307-AB2E-9B1860310C93");
            // A negative HRESULT means the item could not be created from the path.
            if (ShellNativeMethods.SHCreateItemFromParsingName(fileName, IntPtr.Zero, ref guid, out shellItem) < 0)
            {
                return base64String;
            }

            if (shellItem == null)
            {
                return base64String;
            }

            try
            {
                // Only these two attributes are asked for, and the call overwrites the mask with
                // the ones that apply.
                ShellNativeMethods.ShellFileGetAttributesOptions Attribs = ShellNativeMethods.ShellFileGetAttributesOptions.Folder |ShellNativeMethods.ShellFileGetAttributesOptions.FileSystem;

                shellItem.GetAttributes(Attribs, out Attribs);
                // Only file-system items that are not folders get a thumbnail. Folders and virtual
                // items return empty.
                if((Attribs & ShellNativeMethods.ShellFileGetAttributesOptions.Folder) == 0 && (Attribs & ShellNativeMethods.ShellFileGetAttributesOptions.FileSystem) != 0)
                {
                    //Get the thumbnail for the file
                    ShellThumbnail thumbnail = new ShellThumbnail(shellItem);

                    //Convert thumbnail to Base64String
                    using (MemoryStream ms = new MemoryStream())
                    {
                        thumbnail.Bitmap.Save(ms, ImageFormat.Png);
                        base64String = Convert.ToBase64String(ms.GetBuffer(), 0, (int)ms.Length);
                    }
                }

            }
            catch (Exception)
            {
            }
            finally
            {
                // The release runs on every path once the item exists, including after an
                // exception.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(shellItem);
            }

            return base64String;
        }
    }
}

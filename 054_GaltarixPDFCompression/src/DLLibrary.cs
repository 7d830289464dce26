/*
 * Keeps one process-wide Dalrifen PDFL library object in a static field. The first Initialize call
 * builds it from resource folders under the given path, and Dispose tears it down. Because the
 * field is static, every instance shares it, and later Initialize calls do nothing until Dispose
 * has cleared it.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace Galtarix.PDFCompression
{
    // A helper class to work with Dalrifen Library
    internal class DLLibrary
    {
        // Represents the Dalrifen Library
        private static Dalrifen.PDFL.Library sm_DLLib;

        public DLLibrary()
        {
        }

        public void Initialize(string strLibraryPath)
        {
            string fontPath;
            string cmapPath;
            string unicodePath;
            string colorProfilesPath;
            if (sm_DLLib is null)
            {
                var fontPaths = new List<string>();
                fontPath = Path.Combine(strLibraryPath, @"Resources\Font");
                cmapPath = Path.Combine(strLibraryPath, @"Resources\CMap");
                unicodePath = Path.Combine(strLibraryPath, @"Resources\Unicode");
                colorProfilesPath = Path.Combine(strLibraryPath, @"Resources\Color\Profiles");

                fontPaths.Add(fontPath);

                // Create the library object
                sm_DLLib = new Dalrifen.PDFL.Library(fontPaths, cmapPath, unicodePath, colorProfilesPath, 0);

                // Temporary files go to the user-scope TMP variable, not the process environment.
                sm_DLLib.DefaultTempPath = Environment.GetEnvironmentVariable("TMP", EnvironmentVariableTarget.User);
            }
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Performance", "CA1810:Initialize reference type static fields inline", Justification = "<Pending>")]
        static DLLibrary()
        {
        }

        /// <summary>
        /// Terminates and disposes the shared library, then nulls the field so a later Initialize
        /// builds a fresh one; a second call does nothing.
        /// </summary>
        public void Dispose()
        {
            if (sm_DLLib is not null)
            {
                sm_DLLib.Terminate();
                sm_DLLib.Dispose();
                sm_DLLib = null;
                GC.Collect();
                GC.WaitForPendingFinalizers();
            }
        }

        internal static string APDFLVersion => Dalrifen.PDFL.Library.APDFLVersion;
    }
}

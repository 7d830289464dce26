/*
 * Support types for the AutoCAD extractor: an index status record with its collected exceptions,
 * static helpers for bitmap bytes and exception filtering, and a comparer that orders index object
 * properties by category and weight. JSONProperty in the indexing serializer calls ExtractBitmap
 * to encode bitmap values.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.DwgIndx;
using AcadIndexDataExtractor;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace Connect.Extraction.Extractors.AutoCADExtractor
{
    /// <summary>
    /// Pairs the level of indexing reached with the exceptions met along the way. The parameterless
    /// constructor starts with an empty list, while the other keeps the given list as passed.
    /// </summary>
    public class IndexStatus
    {
        public enum IndexStatusCode
        {
            Failed = 0,
            Property = 1,
            Deep = 2,
            Full = 3,
        }

        public IndexStatus()
        {
            Exceptions = new List<Exception>();
        }

        public IndexStatus(IndexStatusCode status, List<Exception> exs)
        {
            Exceptions = exs;
            Status = status;
        }


        public List<Exception> Exceptions { get; set; }
        public IndexStatusCode Status { get; set; }
    }

    // Utility class with statics
    public static class Utility
    {
        /// <summary>
        /// Encodes the bitmap as BMP file bytes in memory; the stream is disposed once its bytes
        /// are copied out.
        /// </summary>
        public static byte[] ExtractBitmap(Bitmap bitmap)
        {
            using (var stream = new MemoryStream())
            {
                bitmap.Save(stream, ImageFormat.Bmp);
                return stream.ToArray();
            }
        }

        /// <summary>
        /// Returns true only for AutoCAD runtime exceptions whose ErrorStatus is one of two
        /// specific codes; any other exception returns false.
        /// </summary>
        public static bool IgnoreException(System.Exception ex)
        {
            if (ex is Autodesk.AutoCAD.Runtime.Exception)
            {
                Autodesk.AutoCAD.Runtime.Exception ArxEx = ex as Autodesk.AutoCAD.Runtime.Exception;
                if (ArxEx.ErrorStatus == (Autodesk.AutoCAD.Runtime.ErrorStatus)159
                || ArxEx.ErrorStatus == (Autodesk.AutoCAD.Runtime.ErrorStatus)80)
                    return true;
            }
            return false;
        }
    }

    /// <summary>
    /// Sorts properties with category General (in any case) first, other categories by ordinal
    /// case-insensitive name, then by ascending Weight within a category. For example, General with
    /// weight 5 sorts before Alpha with weight 1, and Alpha 1 sorts before Alpha 2.
    /// </summary>
    public class PropertyComparer : IComparer<IndexObjectProperty>
    {

        public int Compare(IndexObjectProperty prop1, IndexObjectProperty prop2)
        {
            // A null on either side compares as equal, whatever the other property holds.
            if (prop1 == null || prop2 == null)
                return 0;

            if ((String.Compare(prop1.Category, "General", StringComparison.OrdinalIgnoreCase) == 0))
            {
                if (string.Compare(prop2.Category, "General", StringComparison.OrdinalIgnoreCase) != 0)
                {
                    return -1;
                }
            }
            else if ((String.Compare(prop2.Category, "General", StringComparison.OrdinalIgnoreCase) == 0))
            {
                if (string.Compare(prop1.Category, "General", StringComparison.OrdinalIgnoreCase) != 0)
                {
                    return 1;
                }
            }

            if ((String.Compare(prop1.Category, prop2.Category, StringComparison.OrdinalIgnoreCase) < 0))
                return -1;
            else
            {
                if ((String.Compare(prop1.Category, prop2.Category, StringComparison.OrdinalIgnoreCase) > 0))
                    return 1;

                if (prop1.Weight < prop2.Weight)
                {
                    return -1;
                }
                else if (prop1.Weight > prop2.Weight)
                {
                    return 1;
                }
                else
                    return 0;
            }
        }
    }
}

/*
 * Copies every string of a StringCollection, in order, into a new array of the same length.
 */
using System;
using System.Collections.Specialized;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.ADMigrator
{
    class StringUtility
    {
        internal static string[] MergeCollectionIntoArray(StringCollection sc)
        {
            string[] result = new string[sc.Count];
            sc.CopyTo(result, 0);

            return result;

        }
}
}

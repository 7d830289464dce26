/*
 * Static helpers for working with customization element collections and for comparing two objects
 * by null state or runtime type.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Autodesk.AutoCAD.Customization;

namespace Autodesk.AutoCAD.ADMigrator
{
    class CustomizationUtility 
    {
        /// <summary>
        /// Linear scan that returns the first element whose ElementID equals the given id by
        /// ordinal, case-sensitive comparison, or null if none does.
        /// </summary>
        internal static CustomizationElement FindElement(CustomizationCollection elements, string elementId)
        {
            foreach (CustomizationElement e in elements)
            {
                if (e.ElementID == elementId)
                {
                    return e;
                }
            }
            return null;
        }
        /// <summary>
        /// The array is sized to the collection's Count and filled from index 0.
        /// </summary>
        internal static object[] CopyCollectionToArray(ICollection collection)
        {
            object[] array = new object[collection.Count];
            collection.CopyTo(array, 0);
            return array;
        }
        /// <summary>
        /// A count of zero or less gives an empty list.
        /// </summary>
        internal static List<bool> MakeBoolList(int count, bool value)
        {
            List<bool> result = new List<bool>();
            for (int i = 0; i < count; i++)
            {
                result.Add(value);
            }
            return result;

        }
        /// <summary>
        /// True when both arguments are null or both are non-null.
        /// </summary>
        internal static bool ObjectsNullStateSame(object obj1, object obj2)
        {
            return ((obj1 == null) == (obj2 == null));
        }

        /// <summary>
        /// Compares exact runtime types. For example, (null, null) gives true, (null, "a") gives
        /// false, and ("a", 1) gives false, as does a derived instance against its base type.
        /// </summary>
        internal static bool ObjectsTypeSame(object obj1, object obj2)
        {
            if (!ObjectsNullStateSame(obj1, obj2))
            {
                return false;
            }
            if (obj1 == null && obj2 == null)
            {
                return true;
            }
            else
            {
                return obj1.GetType() == obj2.GetType();
            }
        }
    }
}

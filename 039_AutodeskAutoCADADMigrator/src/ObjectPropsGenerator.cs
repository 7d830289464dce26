/*
 * Picks the ObjectProps wrapper for a declared type: string-like first, then IList, then
 * ICollection, otherwise CustomizationProperty. The IList test must precede the ICollection one,
 * because every IList also implements ICollection.
 */
using System;
using System.Collections;

namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// Factory class for ObjectProps objects
    /// </summary>
    public class ObjectPropsGenerator
    {
        public static ObjectProps GetObjectProps(Type type, object obj)
        {
            if (StringLikeProperty.IsStringLike(type))
                return new StringLikeProperty(obj);

            if (ListProperty.IsListObject(type))
                return new ListProperty(obj as IList);

            if (CollectionProperty.IsCollectionObject(type))
                return new CollectionProperty(obj as ICollection);

            return new CustomizationProperty(obj);
        }
    }
}

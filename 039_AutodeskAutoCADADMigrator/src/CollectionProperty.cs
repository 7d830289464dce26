/*
 * Wraps an ICollection value for the property walker and tests whether a type implements
 * ICollection.
 */
using System;
using System.Collections;

namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// Represent the collection that derived from Array/ICollection instance.
    /// </summary>
    public class CollectionProperty : ObjectProps
    {
        public CollectionProperty(ICollection obj) : base(obj) { }

        internal static bool IsCollectionObject(Type type)
        {
            if (type == null)
                throw new ArgumentNullException("type");

            // Only interfaces the type implements are listed, so typeof(ICollection) itself does
            // not match, while arrays do.
            foreach (Type inf in type.GetInterfaces())
            {
                if (inf == typeof(ICollection))
                    return true;
            }

            return false;
        }

        public override string GetBriefString()
        {
            if (TheObject == null)
                return "null";

            // Gives the runtime type name and the wrapper's Name, e.g. "ArrayList = Items;".
            return TheObject.GetType().Name + " = " + Name + ";";
        }
    }
}

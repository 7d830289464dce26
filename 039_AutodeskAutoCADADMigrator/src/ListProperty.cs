/*
 * Wraps an IList value, such as an array or list, for the property walker and tests whether a type
 * implements IList.
 */
using System;
using System.Collections;

namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// Represent the IList object. For example Toolbar, pop-menu items
    /// </summary>
    public class ListProperty : ObjectProps
    {
        public ListProperty(IList obj) : base(obj) { }

        internal static bool IsListObject(Type type)
        {
            if (type == null)
                throw new ArgumentNullException("type");

            // GetInterfaces lists only implemented interfaces, so typeof(IList) itself fails here
            // and a member declared as IList is wrapped as a CollectionProperty instead.
            foreach (Type inf in type.GetInterfaces())
            {
                if (inf== typeof(IList))
                    return true;
            }
            return false;
        }

        public override string GetBriefString()
        {
            if (TheObject == null)
                return "null";

            return TheObject.GetType().Name + " = " + Name + ";";
        }
    }
}

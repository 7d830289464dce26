/*
 * Constraint holds a list of allowed values and reports the ValueSet kind exactly when that list
 * has at least one entry. ConstraintValue pairs a stored value with the label shown for it. Lookup
 * columns fill the list and then look values up by stored value or by label.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using Autodesk.AutoCAD.Internal.DatabaseServices;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    class Constraint
    {
        /// <summary>
        /// Created empty in the constructor; callers add ConstraintValue entries through List.
        /// </summary>
        private ArrayList mValueList;

        public Constraint()
        {
            mValueList = new ArrayList();
        }

        public enum Type
        {
            None,
            ValueSet
        } ;

        //
        // Interfaces

        public Type ConstraintType
        {
            get
            {
                if (HasList)
                {
                    return Type.ValueSet;
                }
                else
                {
                    return Type.None;
                }
            }
        }
        public bool HasList
        {
            get
            {
                // A null or empty list means no constraint, so ConstraintType falls back to None.
                return (mValueList != null && mValueList.Count > 0);
            }
        }

        public ArrayList List
        {
            get { return mValueList; }
        }
    }

    class ConstraintValue
    {
        private object mValue;
        private string msDisplayName;

        //
        // Constructors
        //
        public ConstraintValue()
        {
            msDisplayName = "";
        }

        public ConstraintValue(object val, string sDisplayName)
        {
            mValue = val;
            msDisplayName = sDisplayName;
        }

        //
        // Properties

        public object Value { get { return mValue; } set { mValue = value; } }
        public string DisplayName { get { return msDisplayName; } set { msDisplayName = value; } }

        /// <summary>
        /// Returns the label, so anything that formats the object as text shows the display name
        /// rather than the stored value.
        /// </summary>
        public override string ToString()
        {
            return msDisplayName;
        }
    }
}

/*
 * Wraps values whose text form is their ToString result and decides which types qualify.
 */
using System;

namespace Autodesk.AutoCAD.ADMigrator
{
    /// <summary>
    /// Represent property that can be expressed with ToString() method,
    /// inlcuding primitive type (int, string),
    /// AnyString (nuance)
    /// </summary>
    public class StringLikeProperty : ObjectProps
    {
        public StringLikeProperty(object obj) : base(obj) { }

        internal static bool IsStringLike(System.Type type)
        {
            // Booleans, the integer and floating types, decimal and string qualify by type code,
            // enums by IsEnum; char, DateTime and object-typed members do not.
            switch (Type.GetTypeCode(type))
            {
                case TypeCode.Boolean:
                case TypeCode.SByte:
                case TypeCode.Byte:
                case TypeCode.Int16:
                case TypeCode.UInt16:
                case TypeCode.Int32:
                case TypeCode.UInt32:
                case TypeCode.Int64:
                case TypeCode.UInt64:
                case TypeCode.Single:
                case TypeCode.Double:
                case TypeCode.Decimal:
                case TypeCode.String:
                    return true;
            }
            if (type.IsEnum)
                return true;
            return false;
        }

        public override string ToString()
        {
            // NULL check
            if (TheObject == null) // can sometimes be null (nullable type)
                return "";

            // A null value prints as an empty string; a non-null value of any other type throws
            // NotImplementedException, and so does GetBriefString.
            if (IsStringLike(TheObject.GetType()))
                return TheObject.ToString();

            throw new NotImplementedException("The type " + TheObject.GetType().ToString() + "is not implemented to be wrapped as GetPropertyBase");
        }

        public override string GetBriefString()
        {
            // Gives "Name = value;", e.g. a member Width holding 5 gives "Width = 5;".
            return Name + " = " + ToString() + ";";
        }
    }
}

/*
 * Static helpers for the lookup code. They convert .NET values and types to and from DataCell
 * contents and CellType values, build the registry path of the current profile, and format a row
 * as text. They also compare doubles within a tolerance and test for null or DBNull. The value and
 * type mappings accept only bool, string, double and int and throw ArgumentException for anything
 * else.
 */
using System;
using System.Data;

using Autodesk.AutoCAD.Internal.DatabaseServices;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
    sealed class Util
    {
        /// <summary>
        /// Absolute tolerance used by FuzzEqual.
        /// </summary>
        private static double FUZZTOL = 0.000001;
        public static DataCell ObjectToDataCell(object obj)
        {
            // obj must not be null, since GetType is called on it.
            Type type = obj.GetType();
            DataCell c = new DataCell();
            if (type == typeof(bool))
            {
                // A bool is stored as integer 1 or 0, not as a Bool cell, even though
                // TypeToCellType maps bool to CellType.Bool.
                c.SetInteger((bool)obj ? 1 : 0);
            }
            else if (type == typeof(string))
            {
                c.SetString((string)obj);
            }
            else if (type == typeof(double))
            {
                c.SetDouble((double)obj);
            }
            else if (type == typeof(int))
            {
                c.SetInteger((int)obj);
            }
            else
            {
                throw new System.ArgumentException("Unsupported cell datatype " + type.ToString());
            }

            return c;
        }

        /// <summary>
        /// Inverse of TypeToCellType for the four supported cell kinds; any other CellType throws.
        /// </summary>
        public static Type CellTypeToType(CellType ct)
        {
            switch (ct)
            {
                case CellType.CharPtr:
                    return typeof(string);
                case CellType.Double:
                    return typeof(double);
                case CellType.Integer:
                    return typeof(int);
                case CellType.Bool:
                    return typeof(bool);
                default:
                    throw new System.ArgumentException("Unsupported cell datatype " + ct.ToString());
            }
        }

        public static CellType TypeToCellType(Type type)
        {
            if (type == typeof(bool))
            {
                return CellType.Bool;
            }
            else if (type == typeof(string))
            {
                return CellType.CharPtr;
            }
            else if (type == typeof(double))
            {
                return CellType.Double;
            }
            else if (type == typeof(int))
            {
                return CellType.Integer;
            }
            else
            {
                throw new System.ArgumentException("Unsupported cell datatype " + type.ToString());
            }

        }

        public static string GetProfileKey()
        {
            string sKey = Autodesk.AutoCAD.DatabaseServices.HostApplicationServices.Current.UserRegistryProductRootKey; //gets you the year specific ACAD dir

            // The CPROFILE system variable gives the current profile name; with profile "P1" the
            // result is the product root key followed by "\Profiles\P1".
            string sProfile = (string)Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("CPROFILE");
                                //Since we need the DLL to be generic for all years, use CPROFILE to get profile key
            return sKey + @"\Profiles" + @"\" + sProfile;

        }

        /// <summary>
        /// Builds comma-separated text of the row, writing "null" and "DBNull" for missing values;
        /// a row holding 1, DBNull and "a" gives "1,DBNull,a".
        /// </summary>
        public static void Print(DataRow dr)
        {
            bool bfirst = true;
            string rowContent = "";
            foreach (object o in dr.ItemArray)
            {
                if (!bfirst)
                {
                    rowContent += ",";
                }

                if (o == null)
                {
                    rowContent += "null";
                }
                else if (o == System.DBNull.Value)
                {
                    rowContent += "DBNull";
                }
                else
                {
                    rowContent += o.ToString();
                }
                bfirst = false;
            }
        }

        public static void Print(LookupColumnDescriptorCollection col)
        {
            foreach (LookupColumnDescriptor lc in col)
            {
                Print(lc);
            }
        }

        public static void Print(LookupColumnDescriptor lc)
        {
        }

        public static bool FuzzEqual(double fVal1, double fVal2)
        {
            // Inclusive absolute test: 1.0 and 1.0000005 are equal, 1.0 and 1.00001 are not.
            return (Math.Abs(fVal1 - fVal2) <= FUZZTOL);
        }

        public static bool IsNull(object obj)
        {
            // Treats both a null reference and DBNull.Value as empty, matching how DataRow cells
            // report missing values.
            return (obj == null || obj == System.DBNull.Value);
        }

    }
}

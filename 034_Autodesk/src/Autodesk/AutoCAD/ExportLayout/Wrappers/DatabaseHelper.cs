/*
 * Reads and writes settings of a drawing database through its native pointer. The constructor
 * takes the pointer from the managed Database once, and every property uses that stored pointer,
 * so the Database must stay open and undisposed while the helper is used. The static members work
 * on their own: SetPlotStyleMode on a given Database; IsCustomObject, which filters custom objects
 * by their runtime class; and ClearCustomObjectsDbInstanceCount, which only checks its argument.
 */
using System;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;

namespace Autodesk.AutoCAD.ExportLayout.Wrappers
{
    public sealed class DatabaseHelper
    {
        /// <summary>
        /// Stored pointer only; the helper keeps no reference to the Database it came from.
        /// </summary>
        private unsafe AcDbDatabase* _acdbDatabase;

        public unsafe DatabaseHelper(Database db)
        {
            if (ReferenceEquals(db, null))
            {
                // Thrown without a parameter name.
                throw new ArgumentNullException();
            }
            _acdbDatabase = (AcDbDatabase*)db.UnmanagedObject.ToPointer();
            GC.KeepAlive(this);
        }

        public unsafe int CDynDisplayMode
        {
            get
            {
                // The native short is widened to int. The setter narrows with (short), so values
                // outside −32768..32767 wrap; for example, 40000 becomes −25536.
                int num = (int)(short)Module1.yv(_acdbDatabase);
                GC.KeepAlive(this);
                return num;
            }
            set
            {
                Interop.Check((int)Module1.yu(_acdbDatabase, (short)value));
                GC.KeepAlive(this);
            }
        }

        public unsafe bool GeoMarkerVisibility
        {
            get
            {
                bool result = Module1.yt(_acdbDatabase);
                GC.KeepAlive(this);
                return result;
            }
            set
            {
                Interop.Check((int)Module1.ys(_acdbDatabase, value));
                GC.KeepAlive(this);
            }
        }

        public unsafe double Mleaderscale
        {
            get
            {
                double result = Module1.yr(_acdbDatabase);
                GC.KeepAlive(this);
                return result;
            }
            set
            {
                Interop.Check((int)Module1.yq(_acdbDatabase, value));
                GC.KeepAlive(this);
            }
        }

        public unsafe int PreviewType
        {
            get
            {
                // Same short narrowing in the setter as in CDynDisplayMode.
                int num = (int)(short)Module1.yp(_acdbDatabase);
                GC.KeepAlive(this);
                return num;
            }
            set
            {
                Interop.Check((int)Module1.yo(_acdbDatabase, (short)value));
                GC.KeepAlive(this);
            }
        }

        public static unsafe void SetPlotStyleMode(Database? mgdb, bool value)
        {
            if (ReferenceEquals(mgdb, null))
            {
                throw new ArgumentNullException();
            }
            // A Database with a null native pointer is skipped without error.
            AcDbDatabase* ptr = (AcDbDatabase*)(void*)((DisposableWrapper)mgdb).UnmanagedObject;
            if (ptr != null)
            {
                Interop.Check((int)Module1.acdbSetPlotStyleMode(ptr, value));
            }
        }

        public static bool IsCustomObject(ObjectId objId)
        {
            // Only objects the platform reports as custom reach the name filter, which then
            // excludes known classes and applications.
            if (!DBObject.IsCustomObject(objId))
            {
                return false;
            }
            RXClass objectClass = objId.ObjectClass;
            string appName = objectClass.AppName;
            string name = objectClass.Name;
            return IsCustomClassName(appName, name);
        }

        private static bool IsCustomClassName(string? appName, string? className)
        {
            // A case-insensitive match with either of the two class names or any listed
            // application name gives false. Otherwise the result is true unless the application
            // name starts with the WipeOut prefix; that check is case-sensitive and includes a
            // leading double quote.
            if (string.Compare(className, "AcDbDimAssoc", ignoreCase: true) != 0 && string.Compare(className, "AcDbMPolygon", ignoreCase: true) != 0 && string.Compare(appName, "ObjectDBX Classes", ignoreCase: true) != 0 && string.Compare(appName, "ACDB_MLEADERSTYLE_CLASS", ignoreCase: true) != 0 && string.Compare(appName, "ACDB_MLEADER_CLASS", ignoreCase: true) != 0 && string.Compare(appName, "ISM", ignoreCase: true) != 0 && string.Compare(appName, "EXAC_ESW", ignoreCase: true) != 0 && string.Compare(appName, "ATEXT|AutoCAD Express Tool|expresstools@autodesk.com", ignoreCase: true) != 0 && string.Compare(appName, "RText|AutoCAD Express Tool|expresstools@autodesk.com", ignoreCase: true) != 0)
            {
                return !appName.StartsWith("\"WipeOut|");
            }
            return false;
        }

        private unsafe AcDbDatabase* GetDatabaseImpObj(Database? mgdb)
        {
            // Reads the pointer of the Database passed in, not the one stored by the constructor.
            AcDbDatabase* result = (AcDbDatabase*)(void*)((DisposableWrapper)mgdb).UnmanagedObject;
            GC.KeepAlive(this);
            return result;
        }
    
        /// <summary>
        /// Forgets the custom objects counted for the database, after they were erased from it.
        /// The host counts none here: a custom object is a proxy, counted by what the drawing
        /// holds.
        /// </summary>
        public static void ClearCustomObjectsDbInstanceCount(Database? db)
        {
            // Rejects null and does nothing else.
            if (ReferenceEquals(db, null))
            {
                throw new ArgumentNullException();
            }
        }
}
}

/*
 * Tracks, for each drawing path, which Database object was recorded as modified, keyed by the
 * lower-cased path so lookups ignore case. Add records a database only when IsDrawingModified
 * reports a change. If a different Database later arrives for the same path, the entry is flagged
 * IsBreakDown, and IsModified then reports true for any database with that filename. ToBeDestroyed
 * flags an entry only for the database it was recorded with, and Remove drops the entry. The
 * caller sets ActivatedDb, and only that database goes through the DBMOD check.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;

namespace CollaborationInterop
{
    internal class ModifiedDwgData
    {
        private readonly Dictionary<string, DwgData> data = new();
        public Database ActivatedDb = null!;

        //1.1.12, there will be issue if we compare database only, we need to check dbmod after database.
        private bool IsDrawingModified(Database db)
        {
            bool isModified = true;

            try
            {
                if (ActivatedDb != null && ActivatedDb.Equals(db))
                {
                    isModified = Convert.ToInt16(Application.GetSystemVariable("DBMOD")) != 0;
                }
            }
            catch (Exception) { }

            return isModified;
        }

        public void Add(string filepath, Database db)
        {
            if (IsDrawingModified(db))
            {
                string key = filepath.ToLower(CultureInfo.InvariantCulture);

                if (!data.ContainsKey(key))
                {
                    data.Add(key, new DwgData(db));
                }
                else if (!data[key].Db.Equals(db))
                {
                    data[key].IsBreakDown = true;
                }
            }
        }

        public bool IsModified(Database db)
        {
            // Builds the key from db.Filename, so it matches an Add call only when the path passed
            // there equals this filename, ignoring case.
            string key = db.Filename.ToLower(CultureInfo.InvariantCulture);

            return data.ContainsKey(key) && (data[key].IsBreakDown || data[key].Db.Equals(db));
        }

        public bool IsTobeDestroyed(string filename)
        {
            string key = filename.ToLower(CultureInfo.InvariantCulture);

            return data.ContainsKey(key) && data[key].TobeDestroyed;
        }

        public bool IsBreakDown(string filename)
        {
            string key = filename.ToLower(CultureInfo.InvariantCulture);

            return data.ContainsKey(key) && data[key].IsBreakDown;
        }

        public void ToBeDestroyed(Database db)
        {
            string key = db.Filename.ToLower(CultureInfo.InvariantCulture);

            if (data.ContainsKey(key) && data[key].Db.Equals(db))
            {
                data[key].TobeDestroyed = true;
            }
        }

        public void Remove(string filename)
        {
            string key = filename.ToLower(CultureInfo.InvariantCulture);

            if (data.ContainsKey(key))
            {
                data.Remove(key);
            }
        }

        /// <summary>
        /// Mutable record for one path. Both flags start false, and the code here only ever sets
        /// them to true.
        /// </summary>
        private class DwgData
        {
            public DwgData(Database db)
            {
                Db = db;
                TobeDestroyed = false;
                IsBreakDown = false;
            }

            public Database Db { get; set; }

            public bool TobeDestroyed { get; set; }

            public bool IsBreakDown { get; set; }
        }
    }
}

// Stands in for the SQL Server database server: the columns and rows of one result set, read from SQLite.
using System;
using System.Collections.Generic;
using Mono.Data.Sqlite;

namespace SqlServer
{
    internal class ResultSet
    {
        public List<string> Names = new List<string>();
        public List<TdsType> Types = new List<TdsType>();
        public List<object[]> Rows = new List<object[]>();

        public static ResultSet Read(SqliteDataReader r)
        {
            var rs = new ResultSet();
            int n = r.FieldCount;
            var declared = new string[n];
            for (int i = 0; i < n; i++)
            {
                // an expression without an alias has no column name in SQL Server; SQLite names it by its text
                string name = r.GetName(i);
                // A column whose alias contains one of these characters, or starts with a digit or
                // a minus sign, also goes out unnamed in this stub. SQL Server sends any alias as
                // given.
                rs.Names.Add(System.Text.RegularExpressions.Regex.IsMatch(name, @"[()'+*/|=<>]|^[-\d]") ? "" : name);
                declared[i] = (r.GetDataTypeName(i) ?? "").ToUpperInvariant();
            }
            while (r.Read())
            {
                var row = new object[n];
                for (int i = 0; i < n; i++)
                {
                    object v;
                    try { v = r.GetValue(i); }
                    catch (Exception) { v = r.IsDBNull(i) ? null : (object)r.GetString(i); }
                    row[i] = v is DBNull ? null : v;
                }
                rs.Rows.Add(row);
            }
            // Column types here come from the values read, not from the declaration. An INTEGER
            // column whose values all fit 32 bits goes out as int, and a column of mixed kinds
            // goes out as float or nvarchar. SQL Server takes each column's type from its
            // declaration or expression.
            for (int i = 0; i < n; i++)
            {
                Type t = null;
                bool wide = false, allInt = true;
                foreach (object[] row in rs.Rows)
                {
                    object v = row[i];
                    if (v == null) continue;
                    if (t == null) t = v.GetType();
                    else if (t != v.GetType()) t = (t == typeof(long) || t == typeof(double)) && (v is long || v is double) ? typeof(long) : typeof(string);
                    if (v is long && ((long)v > int.MaxValue || (long)v < int.MinValue)) allInt = false;
                    if ((v is string && ((string)v).Length > 4000) || (v is byte[] && ((byte[])v).Length > 8000)) wide = true;
                }
                if (t == null)
                {
                    try { t = r.GetFieldType(i); } catch (Exception) { t = typeof(string); }
                    if (t == typeof(object)) t = typeof(string);
                }
                // SQL Server's int is SQLite's INTEGER; only a bigint column stays 8 bytes wide.
                if (t == typeof(long) && allInt && !declared[i].Contains("BIGINT")) t = typeof(int);
                if (declared[i].StartsWith("DECIMAL") || declared[i].StartsWith("NUMERIC") || declared[i].Contains("MONEY"))
                {
                    t = typeof(decimal);
                    foreach (object[] row in rs.Rows) if (row[i] != null && !(row[i] is decimal)) row[i] = Convert.ToDecimal(row[i], System.Globalization.CultureInfo.InvariantCulture);
                }
                if (t == typeof(long) || t == typeof(double))
                {
                    // integers and reals mixed in one column go out as float
                    foreach (object[] row in rs.Rows) if (row[i] is double) t = typeof(double);
                    if (t == typeof(double)) foreach (object[] row in rs.Rows) if (row[i] != null) row[i] = Convert.ToDouble(row[i]);
                }
                if (t == typeof(decimal)) rs.Types.Add(new TdsType(0x6A, 17, 38, Scale(rs.Rows, i)));
                else rs.Types.Add(TdsType.For(t, wide || declared[i].Contains("MAX") || declared[i] == "TEXT" || declared[i] == "NTEXT"));
                if (t != typeof(string) && t != typeof(long) && t != typeof(int) && t != typeof(decimal)) continue;
                // Values of another kind than the column's are converted as SQL Server would return them.
                foreach (object[] row in rs.Rows)
                {
                    if (row[i] == null) continue;
                    if (t == typeof(string) && !(row[i] is string)) row[i] = row[i] is byte[] ? System.Text.Encoding.UTF8.GetString((byte[])row[i]) : Convert.ToString(row[i], System.Globalization.CultureInfo.InvariantCulture);
                }
            }
            return rs;
        }

        private static byte Scale(List<object[]> rows, int i)
        {
            int scale = 0;
            foreach (object[] row in rows)
            {
                if (row[i] is decimal) scale = Math.Max(scale, (decimal.GetBits((decimal)row[i])[3] >> 16) & 0xFF);
            }
            return (byte)Math.Min(scale, 18);
        }
    }
}

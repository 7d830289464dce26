// Stands in for the stored procedures of the Oracle and DB2 servers behind their .NET clients: CREATE [OR
// REPLACE] PROCEDURE keeps the definition in the database's table __procedures (as stubs/SqlServer does) and
// DROP PROCEDURE removes it; a call (CommandType.StoredProcedure) runs the statements between BEGIN and END
// on SQLite with the parameters by name. Besides plain statements a body may assign an OUT parameter the
// rows of the last statement (Oracle "x := SQL%ROWCOUNT", DB2 "GET DIAGNOSTICS x = ROW_COUNT") and return
// one query's rows (Oracle "OPEN c FOR SELECT ...", DB2 "DECLARE c CURSOR WITH RETURN FOR SELECT ...").
// ROWNUM <= n and FETCH FIRST n ROWS ONLY become LIMIT n; FROM DUAL and FROM SYSIBM.SYSDUMMY1 go.
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text.RegularExpressions;
using Mono.Data.Sqlite;

namespace SqliteClient
{
    internal static class ClientProcedure
    {
        private const string Table = "__procedures";

        /// <summary>The command that keeps or drops the procedure that the text defines or drops; null for other text.</summary>
        internal static SqliteCommand Definition(SqliteConnection oDb, string strText)
        {
            Match oCreate = Regex.Match(strText, @"^\s*CREATE\s+(OR\s+REPLACE\s+)?PROCEDURE\s+(\w+)", RegexOptions.IgnoreCase);
            Match oDrop = Regex.Match(strText, @"^\s*DROP\s+PROCEDURE\s+(\w+)\s*;?\s*$", RegexOptions.IgnoreCase);
            if (!oCreate.Success && !oDrop.Success)
            {
                return null;
            }
            EnsureTable(oDb);
            if (oDrop.Success)
            {
                return Command(oDb, "DELETE FROM main." + Table + " WHERE name = @n", "n", oDrop.Groups[1].Value);
            }
            string strInsert = oCreate.Groups[1].Success ? "INSERT OR REPLACE" : "INSERT";
            return Command(oDb, strInsert + " INTO main." + Table + " (name, definition, created, altered) VALUES (@n, @d, datetime('now'), datetime('now'))",
                "n", oCreate.Groups[2].Value, "d", strText);
        }

        /// <summary>Runs the procedure; fnExecute gets the command of its result query (or of no rows) and the OUT parameters get their values.</summary>
        internal static T Call<T>(SqliteConnection oDb, SqliteTransaction oTransaction, string strName, IEnumerable<IDataParameter> oParameters, Func<SqliteCommand, T> fnExecute)
        {
            EnsureTable(oDb);
            object oDefinition = Command(oDb, "SELECT definition FROM main." + Table + " WHERE name = @n", "n", strName).ExecuteScalar();
            if (oDefinition == null)
            {
                throw new SqliteException(1, "no such procedure: " + strName);
            }
            string strDefinition = (string)oDefinition;
            Dictionary<string, object> oValues = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
            HashSet<string> oOutputs = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (string[] astrParameter in Parameters(strDefinition))
            {
                oValues[astrParameter[0]] = DBNull.Value;
                if (astrParameter[1] != "IN")
                {
                    oOutputs.Add(astrParameter[0]);
                }
            }
            foreach (IDataParameter oParameter in oParameters)
            {
                oValues[oParameter.ParameterName.TrimStart(':', '@')] = oParameter.Value ?? DBNull.Value;
            }
            Match oBody = Regex.Match(strDefinition, @"\bBEGIN\b(?<body>.*)\bEND\b", RegexOptions.IgnoreCase | RegexOptions.Singleline);
            string strResult = null;
            int nRows = 0;
            foreach (string strStatement in oBody.Groups["body"].Value.Split(';').Select(s => s.Trim()).Where(s => s.Length > 0))
            {
                Match oCursor = Regex.Match(strStatement, @"^(OPEN\s+\w+\s+FOR|DECLARE\s+\w+\s+CURSOR\s+WITH\s+RETURN\s+FOR)\s+(?<query>.*)$", RegexOptions.IgnoreCase | RegexOptions.Singleline);
                Match oAssign = Regex.Match(strStatement, @"^(GET\s+DIAGNOSTICS\s+(?<name>\w+)\s*=\s*ROW_COUNT|(?<name>\w+)\s*:=\s*SQL%ROWCOUNT)$", RegexOptions.IgnoreCase);
                if (oCursor.Success)
                {
                    strResult = oCursor.Groups["query"].Value;
                }
                else if (oAssign.Success)
                {
                    oValues[oAssign.Groups["name"].Value] = nRows;
                }
                else if (!Regex.IsMatch(strStatement, @"^OPEN\s+\w+$", RegexOptions.IgnoreCase))
                {
                    nRows = Statement(oDb, oTransaction, strStatement, oValues).ExecuteNonQuery();
                }
            }
            foreach (IDataParameter oParameter in oParameters)
            {
                if (oOutputs.Contains(oParameter.ParameterName.TrimStart(':', '@')))
                {
                    oParameter.Value = oValues[oParameter.ParameterName.TrimStart(':', '@')];
                }
            }
            return fnExecute(Statement(oDb, oTransaction, strResult ?? "SELECT " + nRows + " WHERE 0", oValues));
        }

        /// <summary>The parameters of a definition: name, mode (IN, OUT or INOUT) and type each.</summary>
        private static IEnumerable<string[]> Parameters(string strDefinition)
        {
            Match oHeader = Regex.Match(strDefinition, @"PROCEDURE\s+\w+\s*(\((?<params>[^()]*(\([^()]*\)[^()]*)*)\))?", RegexOptions.IgnoreCase);
            foreach (string strDeclaration in oHeader.Groups["params"].Value.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                List<string> oWords = strDeclaration.Split((char[])null, StringSplitOptions.RemoveEmptyEntries).ToList();
                string[] astrModes = oWords.Where(s => Regex.IsMatch(s, "^(IN|OUT|INOUT)$", RegexOptions.IgnoreCase)).Select(s => s.ToUpperInvariant()).ToArray();
                oWords.RemoveAll(s => astrModes.Contains(s.ToUpperInvariant()));
                yield return new[] { oWords[0], astrModes.Length == 2 ? "INOUT" : astrModes.FirstOrDefault() ?? "IN", string.Join(" ", oWords.Skip(1)) };
            }
        }

        /// <summary>
        /// Makes the connection's TEMP table procedure_parameters (routine_name, parm_name, ordinal,
        /// parm_mode, type_name) of the procedures kept in the database, for the clients' catalog views.
        /// </summary>
        internal static void ListParameters(SqliteConnection oDb)
        {
            EnsureTable(oDb);
            Command(oDb, "CREATE TEMP TABLE procedure_parameters (routine_name, parm_name, ordinal, parm_mode, type_name)").ExecuteNonQuery();
            List<string[]> oDefinitions = new List<string[]>();
            using (SqliteDataReader oReader = Command(oDb, "SELECT name, definition FROM main." + Table).ExecuteReader())
            {
                while (oReader.Read())
                {
                    oDefinitions.Add(new[] { oReader.GetString(0), oReader.GetString(1) });
                }
            }
            foreach (string[] astrDefinition in oDefinitions)
            {
                int nOrdinal = 0;
                foreach (string[] astrParameter in Parameters(astrDefinition[1]))
                {
                    Command(oDb, "INSERT INTO procedure_parameters VALUES (@r, @n, @o, @m, @t)", "r", astrDefinition[0], "n", astrParameter[0], "o", ++nOrdinal,
                        "m", astrParameter[1], "t", astrParameter[2]).ExecuteNonQuery();
                }
            }
        }

        /// <summary>A body statement on SQLite: the procedure's parameters become SQLite parameters.</summary>
        private static SqliteCommand Statement(SqliteConnection oDb, SqliteTransaction oTransaction, string strStatement, Dictionary<string, object> oValues)
        {
            string strSql = Regex.Replace(strStatement, @"\s+AND\s+ROWNUM\s*<=\s*(\w+)|\s+FETCH\s+FIRST\s+(\w+)\s+ROWS\s+ONLY", " LIMIT $1$2", RegexOptions.IgnoreCase);
            strSql = Regex.Replace(strSql, @"\s+FROM\s+(DUAL|SYSIBM\.SYSDUMMY1)\b", "", RegexOptions.IgnoreCase);
            SqliteCommand oCommand = Command(oDb, strSql);
            oCommand.Transaction = oTransaction;
            foreach (KeyValuePair<string, object> oValue in oValues)
            {
                oCommand.CommandText = Regex.Replace(oCommand.CommandText, @"(?<![.@\w])" + oValue.Key + @"\b", "@" + oValue.Key, RegexOptions.IgnoreCase);
                oCommand.Parameters.Add(new SqliteParameter("@" + oValue.Key, oValue.Value));
            }
            return oCommand;
        }

        internal static void EnsureTable(SqliteConnection oDb)
        {
            Command(oDb, "CREATE TABLE IF NOT EXISTS main." + Table + " (name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT, created TEXT, altered TEXT)").ExecuteNonQuery();
        }

        private static SqliteCommand Command(SqliteConnection oDb, string strSql, params object[] aoNamesAndValues)
        {
            SqliteCommand oCommand = oDb.CreateCommand();
            oCommand.CommandText = strSql;
            for (int i = 0; i < aoNamesAndValues.Length; i += 2)
            {
                oCommand.Parameters.Add(new SqliteParameter("@" + aoNamesAndValues[i], aoNamesAndValues[i + 1]));
            }
            return oCommand;
        }
    }
}

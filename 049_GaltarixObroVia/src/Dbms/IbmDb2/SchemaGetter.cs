/*
 * Supplies the DB2 catalog queries for foreign keys, tables, columns, primary keys, indexes,
 * stored procedures and their parameters. Every query is limited to the connection's CURRENT
 * SCHEMA, and aliases rename DB2 catalog columns to common names, such as table_schem to
 * table_schema. Each property only builds SQL text; running it and reading rows is left to the
 * base class, so column aliases and their order are what callers see.
 */
namespace Galtarix.ObroVia.Dbms.IbmDb2
{
	/// <summary>
	/// SchemaGetter for IBM DB2.
	/// </summary>
	internal class SchemaGetter : Galtarix.ObroVia.SchemaGetter
	{
		/// <summary>
		/// Passes the connection to the base class; this subclass keeps no state of its own.
		/// </summary>
		internal SchemaGetter(Connection oConnection) : base(oConnection) { }

		protected override string SqlSelectFKs {
			get {
				// The CASE maps rule codes 0 to 3 to names such as CASCADE or NO ACTION, and other
				// codes become trimmed numeric text. Ordering by constraint name and key_seq lists
				// the columns of a multi-column key in key order.
				return "SELECT "
					+ "fk_Name,"					// constraint_name
					+ "fkTable_Name,"
					+ "fkColumn_Name,"
					+ "pkTable_Name,"
					+ "pkColumn_Name,"
					+ "CASE update_Rule WHEN 0 THEN 'CASCADE' WHEN 1 THEN 'RESTRICT' WHEN 2 THEN 'SET NULL' WHEN 3 THEN 'NO ACTION' ELSE TRIM(CHAR(update_rule)) END update_rule,"
					+ "CASE delete_Rule WHEN 0 THEN 'CASCADE' WHEN 1 THEN 'RESTRICT' WHEN 2 THEN 'SET NULL' WHEN 3 THEN 'NO ACTION' ELSE TRIM(CHAR(update_rule)) END delete_rule "
					+ "FROM SYSIBM.SqlForeignKeys "
					+ "WHERE pkTable_Schem=CURRENT SCHEMA "
					+ "ORDER BY fk_name, key_seq";
			}
		}

		protected override string SqlSelectTables {
			get {
				// The LEFT JOIN to sysCat.tables only adds the creation date, so a table with no
				// match there still appears, with a null date_created. schema_ver is the constant
				// 1 on every row.
				return "SELECT "
					+ "t.table_catalog,"
					+ "t.table_schema,"
					+ "t.table_name,"
					+ "t.table_type,"
					+ "DATE(c.create_time) date_created,"
					+ "1 schema_ver "
					+ "FROM sysIbm.tables t LEFT JOIN sysCat.tables c ON t.table_schema=c.tabSchema AND t.table_name=c.tabName "
					+ "WHERE t.table_schema=CURRENT SCHEMA "
					+ "ORDER BY t.table_type, t.table_name";
			}
		}

		protected override string SqlSelectColumns {
			get {
				// Returns one row per column under information-schema names, grouped by table and
				// ordered by column name rather than by ordinal position.
				return "SELECT "
					+ "table_catalog,"
					+ "table_schema,"
					+ "table_name,"
					+ "column_name,"
					+ "column_default,"
					+ "is_nullable,"
					+ "data_type,"
					+ "character_maximum_length,"
					+ "numeric_scale,"
					+ "numeric_precision,"
					+ "character_octet_length,"
					+ "character_set_catalog,"
					+ "character_set_schema,"
					+ "character_set_name,"
					+ "collation_catalog,"
					+ "collation_schema,"
					+ "collation_name,"
					+ "domain_catalog,"
					+ "domain_schema,"
					+ "domain_name "
					+ "FROM sysIbm.columns "
					+ "WHERE table_schema=CURRENT SCHEMA "
					+ "ORDER BY table_name, column_name";
			}
		}

		protected override string SqlSelectPrimaryKeys {
			get {
				// The inner join to sysIbm.columns on schema, table and column adds the catalog
				// and the column's ordinal position, so a key column with no matching row there is
				// dropped. Rows are ordered by table name only.
				return "SELECT "
					+ "c.table_catalog,"
					+ "pk.table_schem table_schema,"
					+ "pk.table_name,"
					+ "pk.pk_name,"
					+ "pk.column_name,"
					+ "c.ordinal_position "
					+ "FROM sysIbm.sqlPrimaryKeys pk,sysIbm.columns c "
					+ "WHERE pk.table_schem=CURRENT SCHEMA "
					+ "AND pk.table_schem=c.table_schema "
					+ "AND pk.table_name=c.table_name "
					+ "AND pk.column_name=c.column_name "
					+ "ORDER BY pk.table_name";
			}
		}

		protected override string SqlSelectIndices {
			// type is 2 when the index id exceeds 1, else 1; uniqueRule 'D' gives unique 'FALSE'
			// and any other rule 'TRUE'; a negative clusterRatio gives clustered 'FALSE'. number
			// is the column's position within the index, so the rows of one index come out in key
			// order.
			get {
				// DISTINCT removes duplicates from the joins. The primary key join matches only
				// single-column indexes and only on schema, table and column name.
				return "SELECT DISTINCT "
					+ "t.table_catalog,"				// catalog
					+ "t.table_schema,"
					+ "t.table_name,"
					+ "t.table_catalog index_catalog,"	// index_catalog
					+ "i.indName index_name,"			//index_name
					+ "CASE WHEN i.iid>1 THEN 2 ELSE 1 END type,"// 1 clustered, 2 non-clustered, 3 XML
					+ "i.indSchema index_schema,"
					+ "CASE WHEN pk.key_seq IS NULL THEN 'FALSE' ELSE 'TRUE' END primary_key,"
					+ "c.column_name,"					// column_name
					+ "CASE WHEN i.uniqueRule='D' THEN 'FALSE' ELSE 'TRUE' END unique,"// unique
					+ "CASE WHEN i.clusterRatio<0 THEN 'FALSE' ELSE 'TRUE' END clustered,"// clustered
					+ "i.minPctUsed fill_factor,"
					+ "c.ordinal_position,"//column_ordinal_position
					+ "ic.colSeq number "
					+ "FROM sysCat.indexes i JOIN sysCat.indexColUse ic ON i.indSchema=ic.indSchema AND i.indName=ic.indName "
					+ "JOIN sysIbm.tables t  ON i.tabSchema=t.table_schema AND i.tabName=t.table_name "
					+ "JOIN sysIbm.columns c ON i.tabSchema=c.table_schema AND i.tabName=c.table_name AND ic.colName=c.column_name "
					+ "LEFT JOIN sysIbm.sqlPrimaryKeys pk ON i.tabSchema=pk.table_schem AND i.tabName=pk.table_name AND i.colCount=1 AND ic.colName=pk.column_name "
					+ "WHERE i.tabSchema=CURRENT SCHEMA "
					+ "ORDER BY table_name, index_name, number";
			}
		}

		protected override string SqlSelectStoredProcedures {
			get {
				// Procedure text is not read: routine_definition is always the fixed string 'N/A',
				// and routine_name is returned under the alias specific_name.
				return "SELECT "
					+ "specific_catalog,"
					+ "specific_schema,"
					+ "routine_name specific_name,"
					+ "'N/A' routine_definition,"
					+ "created,"
					+ "last_altered "
					+ "FROM sysIbm.routines "
					+ "WHERE specific_schema=CURRENT SCHEMA "
					+ "ORDER BY specific_name";
			}
		}

		protected override string SqlSelectParemeters {
			get {
				// The LEFT JOIN to sysProcParms supplies mode and type, so an unmatched parameter
				// keeps its row with a null data_type. Mode IN gives 'FALSE', any other mode
				// 'TRUE', and with no mode, ordinal 0 gives 'TRUE'. character_octet_length adds a
				// type-specific amount to the length: VARCHAR 10 gives 12, VARGRAPHIC 10 gives 22,
				// and DECIMAL 10 gives 10 - 5 = 5.
				return "SELECT "
					+ "r.specific_catalog,"
					+ "r.specific_schema,"
					+ "r.routine_name specific_name,"
					+ "p.parmName parameter_name,"
					+ "p.ordinal ordinal_position,"
					+ "CASE WHEN pp.parm_mode='IN' THEN 'FALSE' WHEN pp.parm_mode IS NOT NULL THEN 'TRUE' WHEN p.ordinal=0 THEN 'TRUE' ELSE 'FALSE' END parameter_mode,"
					+ "CASE WHEN pp.parm_mode='IN' THEN 'FALSE' WHEN pp.parm_mode IS NOT NULL THEN 'TRUE' WHEN p.ordinal=0 THEN 'TRUE' ELSE 'FALSE' END is_result,"
					+ "pp.typeName data_type,"
					+ "CASE WHEN pp.typeName IN('CHARACTER','VARCHAR','GRAPHIC','VARGRAPHIC','CLOB','BLOB','DBCLOB','NUMBER') THEN pp.length END character_maximum_length,"
					+ "pp.scale numeric_scale,"
					+ "CASE pp.typeName WHEN 'TINYINT' THEN 2 WHEN 'SMALLINT' THEN 4 WHEN 'INTEGER' THEN 9 WHEN 'LONG' THEN 19 WHEN 'NUMBER' THEN pp.length WHEN 'DECIMAL' THEN pp.length END numeric_precision,"
					+ "CASE pp.typeName WHEN 'VARCHAR' THEN 2 WHEN 'GRAPHIC' THEN pp.length WHEN 'VARGRAPHIC' THEN pp.length+2 WHEN 'BLOB' THEN 4 WHEN 'CLOB' THEN 4 WHEN 'DBCLOB' THEN pp.length+4 WHEN 'DECIMAL' THEN -pp.length/2 ELSE 0 END+pp.length character_octet_length "
					+ "FROM sysIbm.routines r "
					+ "JOIN sysCat.routineParms p ON r.specific_schema=p.routineSchema AND r.specific_name=p.specificName "
					+ "LEFT JOIN sysIbm.sysProcParms pp ON r.specific_schema=pp.procSchema AND r.specific_name=pp.specificName AND p.parmName=pp.parmName "
					+ "WHERE r.specific_schema=CURRENT SCHEMA "
					+ "ORDER BY r.routine_name, p.parmName";
			}
		}
	}
}

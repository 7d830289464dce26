/*
 * Supplies the SQL Server catalog queries the base SchemaGetter uses to read a database's schema.
 * Each override returns a fixed query text. Foreign keys, columns, primary keys, stored procedures
 * and parameters come from INFORMATION_SCHEMA views, while tables, indexes and triggers read the
 * sys catalog views. The index query calls dbo.GetIndexColumns, which must exist in the target
 * database. Every query sets its own ORDER BY, so rows arrive sorted by the keys listed there.
 */
namespace Galtarix.ObroVia.Dbms.MsSql
{
    #region SchemaGetter Class

    /// <summary>
    /// Only the query texts are specialized here; everything else is inherited.
    /// </summary>
    internal class SchemaGetter : Galtarix.ObroVia.SchemaGetter
    {
        #region Constructors

        /// <summary>
        /// The connection goes straight to the base constructor.
        /// </summary>
        internal SchemaGetter(Connection oConnection) : base(oConnection)
        {
        }

        #endregion Constructors

        #region Main Class Methods

        #region overrides

        /// <summary>
        /// Returns select statement for getting existing FKs.
        /// </summary>
        protected override string SqlSelectFKs
        {
            get
            {
                // Referencing and referenced key columns are paired by matching ordinal position,
                // with constraint and schema names matched on both sides. A two-column key
                // therefore yields two rows, one per column pair, ordered by constraint name and
                // then position.
                return @"SELECT rc.constraint_Name AS fk_Name,kcu.table_Name AS fkTable_Name," +
                        "kcu.column_Name AS fkColumn_Name,kcup.table_Name AS pkTable_Name,kcup.column_Name AS pkColumn_Name," +
                        "rc.update_Rule,rc.delete_Rule " +
                        "FROM INFORMATION_SCHEMA.Referential_Constraints rc,INFORMATION_SCHEMA.Key_Column_Usage kcu," +
                        "INFORMATION_SCHEMA.Key_Column_Usage kcup " +
                        "WHERE rc.constraint_Name=kcu.constraint_Name AND rc.constraint_Schema=kcu.constraint_Schema " +
                        "AND rc.unique_Constraint_Name=kcup.constraint_Name AND rc.unique_Constraint_Schema=kcup.constraint_Schema " +
                        "AND kcu.ordinal_Position=kcup.ordinal_Position " +
                        "ORDER BY rc.constraint_Name, kcu.ordinal_Position";
            }
        }

        /// <summary>
        /// Returns select statement for getting existing tables.
        /// </summary>
        protected override string SqlSelectTables
        {
            get
            {
                // Type 'U' maps to BASE TABLE and 'V' to VIEW, and permissions(object_id) != 0
                // leaves out objects on which the current user holds no permission. schema_id is
                // returned as an extra column after DATE_CREATED.
                return "SELECT DISTINCT db_name() AS TABLE_CATALOG,schema_name(o.schema_id) AS TABLE_SCHEMA,o.name AS TABLE_NAME,CASE o.type WHEN 'U' THEN 'BASE TABLE' WHEN 'V' THEN 'VIEW' END AS TABLE_TYPE,create_date AS DATE_CREATED, schema_id FROM sys.objects o WHERE o.type IN ('U', 'V') AND permissions(o.object_id) != 0 ORDER BY TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME";
            }
        }
        
        /// <summary>
        /// Returns select statement for getting existing columns.
        /// </summary>
        protected override string SqlSelectColumns
        {
	        get
	        {
                // Columns are sorted by name within each table, not by their position in the
                // table.
                return "SELECT TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME, COLUMN_DEFAULT, IS_NULLABLE, DATA_TYPE, " +
                        "CHARACTER_MAXIMUM_LENGTH, NUMERIC_SCALE, NUMERIC_PRECISION, CHARACTER_OCTET_LENGTH, " +
                        "CHARACTER_SET_CATALOG, CHARACTER_SET_SCHEMA, CHARACTER_SET_NAME, " +
                        "COLLATION_CATALOG, COLLATION_SCHEMA, COLLATION_NAME, DOMAIN_CATALOG, DOMAIN_SCHEMA, DOMAIN_NAME " +
                        "FROM INFORMATION_SCHEMA.COLUMNS " +
                        "ORDER BY TABLE_CATALOG, TABLE_SCHEMA, TABLE_NAME, COLUMN_NAME";
	        }
	}

	/// <summary>
	/// Returns select statement for getting existing primary keys.
	/// </summary>
	protected override string SqlSelectPrimaryKeys
	{
	        get
	        {
		/// This select statement uses features of ANSI standard INFORMATION_SCHEMA
                return "SELECT TC.TABLE_CATALOG, TC.TABLE_SCHEMA, TC.TABLE_NAME, TC.CONSTRAINT_NAME AS PK_NAME, " +
                        "KCU.COLUMN_NAME, KCU.ORDINAL_POSITION AS ORDINAL " +
                        "FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS TC JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE KCU " +
                        "ON TC.CONSTRAINT_NAME = KCU.CONSTRAINT_NAME " +
                        "WHERE TC.CONSTRAINT_TYPE = 'PRIMARY KEY' " +
                        "ORDER BY TC.TABLE_CATALOG, TC.TABLE_SCHEMA, TC.TABLE_NAME, TC.CONSTRAINT_NAME";
        }
    }

    /// <summary>
    /// Returns select statement for getting existing indices.
    /// </summary>
    protected override string SqlSelectIndices
    {
        get
        {
            /// This select statement uses features not of ANSI standard INFORMATION_SCHEMA
            return
@"SELECT 
   DB_NAME() AS INDEX_CATALOG, 
 OBJECT_NAME(i.object_id) AS TABLE_NAME, 
 i.name AS INDEX_NAME, 
 dbo.GetIndexColumns(OBJECT_NAME(i.object_id), i.object_id, i.index_id) AS COLUMN_LIST, 
 CASE INDEXPROPERTY(i.object_id, i.name, 'IsClustered') WHEN 1 THEN 'TRUE' ELSE 'FALSE' END AS IS_CLUSTERED, 
 CASE INDEXPROPERTY(i.object_id, i.name, 'IsUnique') WHEN 1 THEN 'TRUE' ELSE 'FALSE' END AS IS_UNIQUE, 
 CASE WHEN T.TABLE_NAME IS NOT NULL THEN 'TRUE' ELSE 'FALSE' END  AS PRIMARY_KEY
FROM  
 sys.indexes i LEFT OUTER JOIN INFORMATION_SCHEMA.TABLE_CONSTRAINTS T 
      ON T.CONSTRAINT_NAME = i.name 
         AND T.TABLE_NAME = OBJECT_NAME(i.object_id) 
         AND T.CONSTRAINT_TYPE = 'PRIMARY KEY'
WHERE 
   (i.index_id BETWEEN 1 AND 254) 
   And Coalesce(IndexProperty(i.object_id, i.name, 'IsStatistics'), 0) = 0 
   AND OBJECTPROPERTY(i.object_id, 'IsMsShipped') = 0
ORDER BY INDEX_NAME;";
        }
    }

    /// <summary>
    /// Returns select statement for getting existing stored procedures.
    /// </summary>
    protected override string SqlSelectStoredProcedures
    {
        get
        {
            // Returns one row per routine, with its definition and its created and altered dates,
            // ordered by name.
            return "SELECT SPECIFIC_CATALOG, SPECIFIC_SCHEMA, SPECIFIC_NAME, ROUTINE_DEFINITION, CREATED, LAST_ALTERED " + 
                    "FROM INFORMATION_SCHEMA.ROUTINES " +
                    "ORDER BY SPECIFIC_NAME";
        }
    }

    /// <summary>
    /// Returns select statement for getting existing stored procedure parameters.
    /// </summary>
    protected override string SqlSelectParemeters
    {
        get
        {
            // Parameters are ordered by name within each routine, and ORDINAL_POSITION carries
            // their declared order.
            return "SELECT SPECIFIC_CATALOG, SPECIFIC_SCHEMA, SPECIFIC_NAME, PARAMETER_NAME, ORDINAL_POSITION, " +
                    "PARAMETER_MODE, IS_RESULT, DATA_TYPE, CHARACTER_MAXIMUM_LENGTH, NUMERIC_SCALE, NUMERIC_PRECISION, " +
                    "CHARACTER_OCTET_LENGTH " +
                    "FROM INFORMATION_SCHEMA.PARAMETERS " +
                    "ORDER BY SPECIFIC_CATALOG, SPECIFIC_SCHEMA, SPECIFIC_NAME, PARAMETER_NAME";
        }
    }

    /// <summary>
    /// Returns select statement for getting existing triggers.
    /// </summary>
    protected override string SqlSelectTriggers
    {
        get
        {
            // Type 'TR' selects triggers, and the join to sys.sql_modules supplies each trigger's
            // definition text.
            return "SELECT sys.objects.name AS TRIGGER_NAME, " +
                   "sys.sql_modules.definition AS TRIGGER_DEFINITION " +
                   "FROM sys.objects INNER JOIN sys.sql_modules ON sys.objects.object_id = sys.sql_modules.object_id " +
                   "WHERE sys.objects.TYPE='TR' ORDER BY sys.objects.name;";
        }
    }

    #endregion overrides

    #endregion Main Class Methods
    }
    #endregion SchemaGetter Class
}

/*
 * Records the constraint shape of one table for COM callers: a table name plus two separate sets
 * of column names. Each set is a Hashtable where a name is both key and value, so adding the same
 * name again is ignored. Primary key columns are kept apart from ordinary columns, so adding a key
 * column does not make HasColumn report it. Callers must add a name to both sets if it belongs in
 * both. Readers get either the Hashtable's value view or a copied array, and neither keeps
 * insertion order.
 */
using System;
using System.Collections.Generic;
using Galtarix.IObroVia;
using System.Collections;

namespace Galtarix.ObroVia
{
    using System.Runtime.InteropServices;

    [Guid("A1C62F3E-E3A4-4a53-B3E7-0D16F2459E5A"),
    ClassInterface(ClassInterfaceType.None),
    ProgId("ObroVia.DorvolinTableConstraint"),
    ComVisible(true)]
    public class DorvolinTableConstraint : IDorvolinTableConstraint
    {
        #region Fields

        private string m_strTableName;
        /// <summary>
        /// Key and value are the same name; only the key lookup matters for deduplication.
        /// </summary>
        private Hashtable m_oPrimaryKeyColumns;
        private Hashtable m_oColumns;

        #endregion

        public DorvolinTableConstraint()
        {
            m_strTableName = "";
            m_oPrimaryKeyColumns = new Hashtable();
            m_oColumns = new Hashtable();
        }


        #region Properties
        public string TableName
        {
            get
            {
                return m_strTableName;
            }
            set
            {
                m_strTableName = value;
            }
        }

        /// <summary>
        /// Returns the Hashtable's own value collection rather than a copy, so later AddColumn
        /// calls show through it.
        /// </summary>
        public ICollection Columns
        {
            get
            {
                return m_oColumns.Values;
            }
        }
        #endregion


        #region Interface Methods
        /// <summary>
        /// A null name throws from ContainsKey before anything is stored.
        /// </summary>
        public void AddColumn(string strColumnName)
        {
            if (!m_oColumns.ContainsKey(strColumnName))
            {
                m_oColumns.Add(strColumnName, strColumnName);
            }
        }

        public bool HasColumn(string strColumnName)
        {
            return m_oColumns.ContainsKey(strColumnName);
        }

        public void AddPrimaryKeyColumn(string strPrimaryKeyColumnName)
        {
            if (!m_oPrimaryKeyColumns.ContainsKey(strPrimaryKeyColumnName))
            {
                m_oPrimaryKeyColumns.Add(strPrimaryKeyColumnName, strPrimaryKeyColumnName);
            }
        }

        public String[] GetPrimaryKeyColumns()
        {
            // The array is sized from the count up front; its order follows hash buckets, not the
            // order in which names were added.
            String[] arrPrimaryKeys = new string[m_oPrimaryKeyColumns.Values.Count];
            int i = 0;
            foreach (String strPrimaryKey in m_oPrimaryKeyColumns.Values)
            {
                arrPrimaryKeys[i] = strPrimaryKey;
                i++;
            }
            return arrPrimaryKeys;
        }
        #endregion
    }
}

/*
 * Groups table constraints by table name so a caller can count them, enumerate them or fetch one
 * by name. Each entry is keyed on TableName as it stands when Add runs, so renaming a constraint
 * later leaves it under its old key.
 */
using System;
using System.Collections.Generic;

using Galtarix.IObroVia;
using System.Collections;

namespace Galtarix.ObroVia
{
    using System.Runtime.InteropServices;

    [Guid("555960FE-20F1-48d3-85CA-B9D35174FF3B"),
    ClassInterface(ClassInterfaceType.None),
    ProgId("ObroVia.DorvolinTableConstraints"),
    ComVisible(true)]
    public class DorvolinTableConstraints : IDorvolinTableConstraints
    {
        private Hashtable m_oTables;

        public DorvolinTableConstraints()
        {
            m_oTables = new Hashtable();
        }

        public int Count
        {
            get
            {
                return m_oTables.Count;
            }
        }

        public void Add(IDorvolinTableConstraint oITableConstraint)
        {
            // Casting to the concrete class throws InvalidCastException for any other
            // IDorvolinTableConstraint implementation, and a second table with the same name makes
            // Hashtable.Add throw.
            DorvolinTableConstraint oTableConstraint = (DorvolinTableConstraint)oITableConstraint;
            m_oTables.Add(oTableConstraint.TableName, oTableConstraint);
        }

        public ICollection GetTables()
        {
            return m_oTables.Values;
        }

        public IDorvolinTableConstraint GetTableConstraint(string strName)
        {
            // An unknown name yields null from the Hashtable indexer rather than an exception.
            return (IDorvolinTableConstraint)m_oTables[strName];
        }
    }
}

using System;
using System.Collections;

namespace Galtarix.RENLETEC.Strings
{
    /// <summary>
    /// A hash of objects keyed on strings that ignores the case of the keys.
    /// </summary>
    [CLSCompliant(true)]
    public class InsensitiveHash
    {
        private Hashtable m_oHash = new Hashtable(StringComparer.OrdinalIgnoreCase);

        /// <summary>Returns the object stored under the key, or null.</summary>
        public virtual object Get(string strKey)
        {
            return m_oHash[strKey];
        }

        /// <summary>Stores the object under the key, replacing any held under it in another case.</summary>
        public virtual void Put(string strKey, object oValue)
        {
            m_oHash[strKey] = oValue;
        }
    }
}

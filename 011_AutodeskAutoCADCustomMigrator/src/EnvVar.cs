using System;
using System.Collections;
using System.Collections.Specialized;
using System.Globalization;
using System.Threading;

namespace Autodesk.AutoCAD.CustomMigrator
{
    // Note: The functionality is very similar to the file.cpp file in the CUI file, but
    // has enough subtle differences as to prevent an exact port.
    // Keeping it here in a separate function - as this does a subset of what
    // the CUI code is doing over there.
    public class EnvVar
    {
        // Environment Variable Dictionary
        // maintained internally.
        StringDictionary m_EnvVars = new StringDictionary();

        /// <summary>
        /// Key to fully expanded value. Add fills it alongside m_EnvVars, which keeps the raw text.
        /// </summary>
        StringDictionary m_EnvVals = new StringDictionary();
        /// <summary>
        /// The expanded values sorted longest first. Encode rebuilds it lazily whenever m_RevVals
        /// is empty.
        /// </summary>
        string[] m_Vals;
        // Used for encoding the string back to env variables.
        StringDictionary  m_RevVals = new StringDictionary();

        public EnvVar() {}

        // Add a new environment variable
        public string Add(string sKey,
                          string sValue,
                          bool bOverwrite)
        {
            // A null or empty key or value is refused and returns null without changing anything.
            if (sKey == null || sValue == null || sKey.Length < 1 || sValue.Length < 1 )
                return null;
            
            // Call explicitly everytime !!!!
            m_RevVals.Clear();            
            // StringDictionary.Add throws on an existing key, and keys are not case-sensitive. The
            // catch treats any failure as a duplicate.
            try
            {
                m_EnvVars.Add(sKey, sValue);
                // Expanding at insert time uses only variables added earlier, so a value that
                // refers to a later variable keeps its %NAME% text.
                m_EnvVals.Add(sKey, Expand(sValue));                
            } catch {
                // Might be present already
                if (bOverwrite)
                {
                    m_EnvVars[sKey] = sValue;
                    m_EnvVals[sKey] = Expand(sValue);
                }
            }
            // Returns the stored expanded value. When the key already existed and bOverwrite is
            // false, this is the old value.
            return m_EnvVals[sKey];
        }

		// Get Raw Value of a key
		public string GetVariable(string sKey)
		{
			return(m_EnvVars[sKey]);
		}
	
		// Get Evaluated Value of a key
		public string GetValue(string sKey)
		{
			return(m_EnvVals[sKey]);
		}
        public ICollection GetKeys()
        {
            return (m_EnvVals.Keys);
        }

		/// <summary>
		/// Sorts strings longest first. For example, "C:\\A\\B" comes before "C:\\A", so Encode
		/// replaces the longer match first.
		/// </summary>
		private class CompareStringByLen : IComparer
		{
			public int Compare(object x, object y)
			{
				return ((string)y).Length - ((string)x).Length;
			}
		}
	
        // Expand this string
        private static string ExpandingUsingDict(string sVal,
                                                 StringDictionary Dict)
        {
            if (sVal == null)
                return null;
            
            // First ensure that the string is expanded properly
            int idx1 = sVal.IndexOf("%", StringComparison.Ordinal);
            int idx2;
            
            // Check if none fond OR not enough for the second to be found.
            while (idx1 != -1 && (idx1+2) < sVal.Length)
            {
                idx2 = sVal.IndexOf("%", idx1+2, StringComparison.Ordinal);
                if (idx2 == -1)
                    break;

                string sSubStr = sVal.Substring(idx1+1, idx2 - idx1 - 1);
                string sSubVal = Dict[sSubStr];
                // An unknown name is left as it is, and the search restarts at its closing %,
                // which may then open a new span.
                if (sSubVal == null ||
                    sSubVal.IndexOf("%"+sSubStr+"%", StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    // Not found ... still continue
					idx1 = sVal.IndexOf("%", idx1+1, StringComparison.Ordinal);
                    continue;
                }
                // Replace this and proceed further
                sVal = sVal.Replace("%"+sSubStr+"%",
                                    sSubVal);
                idx1 = sVal.IndexOf("%", StringComparison.Ordinal);
				
                // Computing and setting varables at the end 
				// to make the code more readable 
                int doubleslashPos = -1;
                if (sVal.Length > 2) 
                {
                    // The search starts at index 2, so a leading UNC "\\\\" is kept. Later doubled
                    // backslashes, created by joining a value ending in \\ with a following \\,
                    // shrink to one. For example, "C:\\Data\\\\x" becomes "C:\\Data\\x".
                    doubleslashPos = sVal.IndexOf("\\\\", 2, StringComparison.Ordinal);
                }
                // handle in a single line - trying to "simplify"
                // complicates the logic and maintenance as the code grows 
                while (doubleslashPos > -1)
                {
                    // Patch for pathname with \\ for network path begining
                    // crappy MS path names.
                    sVal = sVal.Remove(doubleslashPos, 1);
                    // setting next starting position for the next search
                    doubleslashPos = sVal.IndexOf("\\\\", 2, StringComparison.Ordinal);
                }
            }
            return sVal;
        }

        /// <summary>
        /// Expands using the already expanded values, so one pass is enough for chains that were
        /// added in order.
        /// </summary>
        public string Expand(string sVal)
        {
            return (ExpandingUsingDict(sVal,
                                       m_EnvVals));            
        }
        
		/// <summary>
		/// Turns a path back into variable form by replacing each known expanded value, longest
		/// first and ignoring case, with %KEY%. For example, with A = "C:\\P", "c:\\p\\x" becomes
		/// "%A%\\x".
		/// </summary>
		public string Encode(string sValue)
		{
			// Initialize the saved list
			if (m_RevVals.Count == 0)
			{
				// When two keys have the same expanded value, the key seen last while iterating
				// wins.
				m_RevVals = new StringDictionary();
                m_Vals = new string[m_EnvVals.Count];
                int nItem = 0;
                foreach(string sKey in m_EnvVals.Keys)
                { 
                    m_RevVals[m_EnvVals[sKey]] = sKey;
                    m_Vals[nItem++] = m_EnvVals[sKey];
                }
                Array.Sort(m_Vals, new CompareStringByLen());
			}
			
			// We need to have the string in a reverse order 
			// Foo->Baz->Buz 
			// Value of Foo is %Buz%	- we need to access that first
			
            int nVal=0, index;
			// The match uses the UI culture's rules with case ignored, so the result can differ
			// between cultures.
			CompareInfo cmp = CompareInfo.GetCompareInfo(Thread.CurrentThread.CurrentUICulture.LCID);
            while(nVal < m_Vals.Length)
            {
                // The search starts again at 0 after each replacement. A value that appears inside
                // its own %KEY% form would never stop matching.
                while ((index = cmp.IndexOf(sValue, m_Vals[nVal], 0, CompareOptions.IgnoreCase)) >= 0) 
                {
                    sValue = sValue.Substring(0, index) 
                            + "%"+m_RevVals[m_Vals[nVal]]+"%" 
                        + sValue.Substring(index + m_Vals[nVal].Length);
                }
                nVal++;
            }            
			return (sValue);
		}
	    
        // Seems we need this mainly for the
        // productmanager state - to find out
        // what has changed.
        // Simple enough. We only have reference to the
        // value which we would like to show for display
        public bool IsProductFolder(string path)
        {
            // True when any expanded value occurs anywhere in path, case ignored, not only at its
            // start.
            foreach (string sKey in m_EnvVals.Keys)
            {
                if (path.IndexOf(m_EnvVals[sKey],
                                 StringComparison.InvariantCultureIgnoreCase) >= 0)
                    return(true);
                    
            }
            return(false);
        }

        public override string ToString()
        {
            string sVal = "";
            foreach (string sKey in m_EnvVars.Keys)
            {
		        // Variables whose raw and expanded text differ are shown as "key = raw =
		        // expanded". All others are shown as "key = raw".
		        if (m_EnvVars[sKey] != m_EnvVals[sKey])
					sVal += sKey + " = " + m_EnvVars[sKey] + " = " + m_EnvVals[sKey] + "\n";
				else
					sVal += sKey + " = " + m_EnvVars[sKey] + "\n"; 
            }
            return (sVal);
        }

    }
}

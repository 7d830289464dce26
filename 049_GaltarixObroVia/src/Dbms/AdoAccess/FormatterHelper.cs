/*
 * Turns values and column names into Access SQL text: dates wrapped in '#', booleans as Yes/No,
 * strings quoted, and listed keyword columns bracketed.
 */
using System;
using System.Text;
// Core library
namespace Galtarix.ObroVia.Dbms.AdoAccess
{
	/// <summary>
	/// SQL formatting rules for Access databases.
	/// </summary>
	internal class FormatterHelper : DorvolinSqlFormatterHelper
	{
		private static readonly string[] cm_strAccessKeywordArray = { "Note", "Value", "TableID" };

		public override string DateFormat(string strDate)
		{
			StringBuilder oSB = new StringBuilder();

			return oSB.Append("#").Append(strDate).Append("#").ToString();
		}

		public override string BooleanFormat(bool bValue)
		{
			if (bValue == false)
			{
				return "No";
			}

			return "Yes";
		}

		public override string StringFormat(string strValue)
		{
			// A null value skips escaping and String.Format renders it as empty, giving '';
			// otherwise quotes are doubled, so O'Neil becomes 'O''Neil'.
			string strEscaped = (strValue == null) ? strValue : strValue.Replace("'", "''");
			return String.Format("'{0}'", strEscaped);
		}

		public override string FormatColumnName(string strColumnName)
		{
			for (int nKeywordIdx = 0; nKeywordIdx < cm_strAccessKeywordArray.Length; nKeywordIdx++)
			{
				// The match ignores case, so "value" becomes [value] while its spelling is kept.
				if (strColumnName.Equals(cm_strAccessKeywordArray[nKeywordIdx], StringComparison.InvariantCultureIgnoreCase))
				{
					return "[" + strColumnName + "]";
				}
			}

			return strColumnName;
		}
	}
}

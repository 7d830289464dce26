/*
 * Formats SQL literals for DB2: date strings are quoted and padded to full timestamp length, and
 * single quotes inside values are split into concatenated quoted pieces.
 */
using System;

namespace Galtarix.ObroVia.Dbms.IbmDb2
{
	// DB2 Formatter Helper
	//============================================================================
	internal class FormatterHelper : DorvolinSqlFormatterHelper
	{
		//------------------------------------------------------------------------
		// Format date with needed SQL delimiters
		//------------------------------------------------------------------------
		public override String DateFormat( string strDate )
		{
			// A value shorter than 26 characters gets '.000000' appended inside the quotes; for
			// example, a 19-character timestamp becomes 26 characters.
			return string.Format(strDate.Length < 26 ? "'{0}.000000'" : "'{0}'", strDate);
		}

		public override string ReplaceSingleQuotes(string strValue)
		{
			// Each quote closes the current literal, concatenates a quoted single quote, and
			// reopens an N-prefixed literal, so the caller's own surrounding quotes must close it.
			return strValue.Replace("'", "' || '''' || N'");
		}
	}
}

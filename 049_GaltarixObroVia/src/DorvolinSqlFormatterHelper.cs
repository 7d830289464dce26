using System.Runtime.InteropServices;
using Galtarix.IObroVia;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Literal formats of SQL Server; the other systems override what differs.
	/// </summary>
	[ComVisible(true)]
	public class DorvolinSqlFormatterHelper : IDorvolinSQLFormatterHelper
	{
		/// <summary>strDate is yyyy-MM-dd HH:mm:ss[.fff]; '2001-02-03 04:05:06'.</summary>
		public virtual string DateFormat(string strDate)
		{
			return "'" + strDate + "'";
		}

		public virtual string BooleanFormat(bool bValue)
		{
			return bValue ? "1" : "0";
		}

		/// <summary>A Unicode literal: O'Brien gives N'O''Brien'.</summary>
		public virtual string StringFormat(string strValue)
		{
			return "N'" + ReplaceSingleQuotes(strValue ?? string.Empty) + "'";
		}

		public virtual string FormatColumnName(string strColumnName)
		{
			return strColumnName;
		}

		public virtual string ReplaceSingleQuotes(string strValue)
		{
			return strValue.Replace("'", "''");
		}
	}
}

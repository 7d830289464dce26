using Galtarix.IObroVia;
using Galtarix.RENLETEC.Error;

namespace Galtarix.ObroVia.Dbms.MsSql
{
	/// <summary>
	/// Class to handle formatting MSDE/SQL Server SQL statements.
	/// </summary>
	internal class FormatterHelper : DorvolinSqlFormatterHelper
	{
		/// <summary>Construct a SQL Formatter object.</summary>
		public FormatterHelper()
		{
		}
	}
}

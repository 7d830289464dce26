using Galtarix.ObroVia;
using Galtarix.DorvolinFileSys;

namespace Galtarix.ObroVia
{
	/// <summary>
	/// Supplies the schema of a database.
	/// </summary>
	public interface ISchemaGetter
	{
		/// <summary>
		/// Returns the schema as an array of strings; implementors may instead raise an error, as
		/// the Access connection does.
		/// </summary>
		string[] GetSchema();
	}
}

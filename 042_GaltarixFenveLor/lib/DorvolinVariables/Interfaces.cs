using System;
using System.Collections;

namespace Galtarix.IDorvolinVariables
{
	/// <summary>
	/// The variables engine: the values of the batch, document and session variables of the
	/// context that the caller sets, macros ({name}) in texts, values checked against the database
	/// layer's data types (ObroViaDataTypeEnum), and variable names in the universal language and the
	/// product's language.
	/// </summary>
	public interface IVariableInterface
	{
		string StartDelimiter { get; }
		string EndDelimiter { get; }
		string BatchFieldDelimiter { get; }
		string LocalizationID { get; }
		bool IsUniversalLanguage { get; }
		string GetDisplayList(bool bHasBatch, bool bHasDocument, bool bHasBatchFields, bool bHasBatchDef);
		IVarNames Names { get; }
		Object BatchDef { set; }
		Object Session { set; }
		Object AdminSession { set; }
		Object Batch { set; }
		Object Document { set; }

		string Value(string strName);
		bool Expand(ref string strText);
		bool Validate(string strText, int nSqlType);
		string ExpandMacro(string strMacro);
		string GetDefaultForType(Int32 nSqlType);

		bool TranslateToUniversal(ref string strText);
		bool TranslateToLocal(ref string strText);
		string TranslateMacroToUniversal(string strText);
		string TranslateMacroToLocal(string strText);
		bool TranslateMacroWithDelimitersToUniversal(ref string strText);
		bool TranslateMacroWithDelimitersToLocal(ref string strText);
		void Dispose();
		bool EnableIndexFieldExpansion { set; }
		bool HasMacro(string strText);
	}

	/// <summary>A list of variable names.</summary>
	public interface IVarNames
	{
		String this[int nIndex] { get; }
		int Count { get; }
		IEnumerator GetEnumerator();
	}
}

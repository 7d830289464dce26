using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Resources;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using Galtarix.IDorvolinVariables;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Configuration;

namespace Galtarix.DorvolinVariables
{
	/// <summary>
	/// The variables engine. A variable is named in braces ({Batch Name}); its value is the property
	/// of the context object that the caller set (Batch, BatchDef, Document, Session, else
	/// AdminSession). {$Name} is the batch field Name of the batch (its BatchFields dictionary); with
	/// EnableIndexFieldExpansion a name that is no variable is an index field of the document (its
	/// IndexFields dictionary). The names are universal (English); the product's language gives the
	/// local names (resources Names), which the translations swap.
	/// </summary>
	[ComVisible(true)]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("DORVOLINVariables.Interface")]
	public class VariableInterface : IVariableInterface, IDisposable
	{
		private enum Context { Batch, BatchDef, Document, Session }

		private sealed class Variable
		{
			internal readonly string Name;
			internal readonly Context Context;
			internal readonly string Property;

			internal Variable(string strName, Context eContext, string strProperty)
			{
				Name = strName;
				Context = eContext;
				Property = strProperty;
			}
		}

		private static readonly Variable[] sm_aoVariables =
		{
			new Variable("Batch Name", Context.Batch, "Name"),
			new Variable("Batch ID", Context.Batch, "ID"),
			new Variable("Batch Class Name", Context.BatchDef, "Name"),
			new Variable("Document ID", Context.Document, "ID"),
			new Variable("Document Class Name", Context.Document, "ClassName"),
			new Variable("User ID", Context.Session, "UserID"),
			new Variable("Station ID", Context.Session, "StationID"),
		};

		private static readonly ResourceManager sm_oNames = new ResourceManager("Galtarix.DorvolinVariables.Names", typeof(VariableInterface).Assembly);

		private object m_oBatchDef;
		private object m_oSession;
		private object m_oAdminSession;
		private object m_oBatch;
		private object m_oDocument;
		private bool m_bIndexFieldExpansion;

		public string StartDelimiter
		{
			get { return "{"; }
		}

		public string EndDelimiter
		{
			get { return "}"; }
		}

		public string BatchFieldDelimiter
		{
			get { return "$"; }
		}

		/// <summary>The product language (AscentInfo's culture) as its LCID, "1033" for en-US.</summary>
		public string LocalizationID
		{
			get { return ProductCulture.LCID.ToString(CultureInfo.InvariantCulture); }
		}

		/// <summary>True when the product's language names the variables as the universal language does.</summary>
		public bool IsUniversalLanguage
		{
			get { return sm_aoVariables.All(oVariable => LocalName(oVariable.Name) == oVariable.Name); }
		}

		private static CultureInfo ProductCulture
		{
			get { return CultureInfo.GetCultureInfo(AscentInfo.GetCultureInfoName()); }
		}

		private static string LocalName(string strUniversal)
		{
			return sm_oNames.GetString(strUniversal, ProductCulture) ?? strUniversal;
		}

		/// <summary>The macros that the caller can use, one a line: the session's always, the others as the flags say.</summary>
		public string GetDisplayList(bool bHasBatch, bool bHasDocument, bool bHasBatchFields, bool bHasBatchDef)
		{
			bool[] abHas = { bHasBatch, bHasBatchDef, bHasDocument, true };
			var oMacros = sm_aoVariables.Where(oVariable => abHas[(int)oVariable.Context]).Select(oVariable => LocalName(oVariable.Name)).ToList();
			IDictionary oBatchFields = bHasBatchFields ? ContextValue(m_oBatch, "BatchFields") as IDictionary : null;
			if (oBatchFields != null)
			{
				oMacros.AddRange(oBatchFields.Keys.Cast<object>().Select(oKey => BatchFieldDelimiter + oKey));
			}
			return string.Join("\r\n", oMacros.Select(strName => StartDelimiter + strName + EndDelimiter));
		}

		/// <summary>The names of the variables in the product's language.</summary>
		public IVarNames Names
		{
			get { return new VarNames(); }
		}

		internal static string[] LocalNames()
		{
			return sm_aoVariables.Select(oVariable => LocalName(oVariable.Name)).ToArray();
		}

		public object BatchDef
		{
			set { m_oBatchDef = value; }
		}

		public object Session
		{
			set { m_oSession = value; }
		}

		public object AdminSession
		{
			set { m_oAdminSession = value; }
		}

		public object Batch
		{
			set { m_oBatch = value; }
		}

		public object Document
		{
			set { m_oDocument = value; }
		}

		public bool EnableIndexFieldExpansion
		{
			set { m_bIndexFieldExpansion = value; }
		}

		/// <summary>The value of the variable (local or universal name, no delimiters); empty when it has none.</summary>
		public string Value(string strName)
		{
			string strValue;
			return TryGetValue(strName, out strValue) ? strValue : string.Empty;
		}

		/// <summary>Replaces each macro of the text by its value; false when one had no value (it stays).</summary>
		public bool Expand(ref string strText)
		{
			bool bAll = true;
			strText = MacroPattern.Replace(strText, oMatch =>
			{
				string strValue;
				if (TryGetValue(oMatch.Groups[1].Value, out strValue))
				{
					return strValue;
				}
				bAll = false;
				return oMatch.Value;
			});
			return bAll;
		}

		/// <summary>The value of one macro ({name} or name); an unknown macro comes back unchanged.</summary>
		public string ExpandMacro(string strMacro)
		{
			string strValue;
			return TryGetValue(StripDelimiters(strMacro) ?? strMacro, out strValue) ? strValue : strMacro;
		}

		public bool HasMacro(string strText)
		{
			return MacroPattern.Matches(strText ?? string.Empty).Cast<Match>().Any(oMatch => IsKnown(oMatch.Groups[1].Value));
		}

		/// <summary>Whether the text is a value of the data type (ObroViaDataTypeEnum), read in the user's format.</summary>
		public bool Validate(string strText, int nSqlType)
		{
			switch ((ObroViaDataTypeEnum)nSqlType)
			{
				case ObroViaDataTypeEnum.DorvolinTypeChar:
				case ObroViaDataTypeEnum.DorvolinTypeMemo:
					return strText != null;
				case ObroViaDataTypeEnum.dorvolinInt32:
					int nValue;
					return int.TryParse(strText, NumberStyles.Integer, CultureInfo.CurrentCulture, out nValue);
				case ObroViaDataTypeEnum.DorvolinTypeDouble:
					double dValue;
					return double.TryParse(strText, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out dValue);
				case ObroViaDataTypeEnum.DorvolinTypeBoolean:
					bool bValue;
					return strText == "0" || strText == "1" || bool.TryParse(strText, out bValue);
				case ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP:
					DateTime dtValue;
					return DateTime.TryParse(strText, CultureInfo.CurrentCulture, DateTimeStyles.None, out dtValue);
				case ObroViaDataTypeEnum.DorvolinTypeBinary:
					return strText != null && strText.Length % 2 == 0 && Regex.IsMatch(strText, "^[0-9A-Fa-f]*$");
				default:
					return false;
			}
		}

		/// <summary>The value a new field of the data type starts with: empty text, 0, or today.</summary>
		public string GetDefaultForType(int nSqlType)
		{
			switch ((ObroViaDataTypeEnum)nSqlType)
			{
				case ObroViaDataTypeEnum.dorvolinInt32:
				case ObroViaDataTypeEnum.DorvolinTypeDouble:
				case ObroViaDataTypeEnum.DorvolinTypeBoolean:
					return "0";
				case ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP:
					return DateTime.Today.ToString("d", CultureInfo.CurrentCulture);
				default:
					return string.Empty;
			}
		}

		public bool TranslateToUniversal(ref string strText)
		{
			return TranslateText(ref strText, false);
		}

		public bool TranslateToLocal(ref string strText)
		{
			return TranslateText(ref strText, true);
		}

		/// <summary>A variable's name (no delimiters) in the universal language; any other text comes back unchanged.</summary>
		public string TranslateMacroToUniversal(string strText)
		{
			string strName;
			return TranslateName(strText, false, out strName) ? strName : strText;
		}

		public string TranslateMacroToLocal(string strText)
		{
			string strName;
			return TranslateName(strText, true, out strName) ? strName : strText;
		}

		public bool TranslateMacroWithDelimitersToUniversal(ref string strText)
		{
			return TranslateMacroWithDelimiters(ref strText, false);
		}

		public bool TranslateMacroWithDelimitersToLocal(ref string strText)
		{
			return TranslateMacroWithDelimiters(ref strText, true);
		}

		/// <summary>Lets the context objects go.</summary>
		public void Dispose()
		{
			m_oBatchDef = m_oSession = m_oAdminSession = m_oBatch = m_oDocument = null;
		}

		private Regex MacroPattern
		{
			get { return new Regex(Regex.Escape(StartDelimiter) + "([^" + Regex.Escape(StartDelimiter + EndDelimiter) + "]+)" + Regex.Escape(EndDelimiter)); }
		}

		/// <summary>The name inside the delimiters, or null when the text is no single macro.</summary>
		private string StripDelimiters(string strText)
		{
			Match oMatch = MacroPattern.Match(strText ?? string.Empty);
			return oMatch.Success && oMatch.Length == strText.Length ? oMatch.Groups[1].Value : null;
		}

		/// <summary>The variable of a local or universal name.</summary>
		private static Variable Find(string strName)
		{
			return sm_aoVariables.FirstOrDefault(oVariable => string.Equals(oVariable.Name, strName, StringComparison.OrdinalIgnoreCase)
				|| string.Equals(LocalName(oVariable.Name), strName, StringComparison.OrdinalIgnoreCase));
		}

		private bool IsKnown(string strName)
		{
			return Find(strName) != null || strName.StartsWith(BatchFieldDelimiter) || IndexFields(strName) != null;
		}

		private bool TryGetValue(string strName, out string strValue)
		{
			object oValue;
			Variable oVariable = Find(strName);
			if (oVariable != null)
			{
				object oContext = oVariable.Context == Context.Batch ? m_oBatch : oVariable.Context == Context.BatchDef ? m_oBatchDef
					: oVariable.Context == Context.Document ? m_oDocument : m_oSession ?? m_oAdminSession;
				oValue = ContextValue(oContext, oVariable.Property);
			}
			else if (strName.StartsWith(BatchFieldDelimiter))
			{
				IDictionary oFields = ContextValue(m_oBatch, "BatchFields") as IDictionary;
				oValue = oFields == null ? null : oFields[strName.Substring(BatchFieldDelimiter.Length)];
			}
			else
			{
				IDictionary oFields = IndexFields(strName);
				oValue = oFields == null ? null : oFields[strName];
			}
			strValue = oValue == null ? null : Convert.ToString(oValue, CultureInfo.CurrentCulture);
			return strValue != null;
		}

		/// <summary>The document's index fields when their expansion is on and one is named so, else null.</summary>
		private IDictionary IndexFields(string strName)
		{
			IDictionary oFields = m_bIndexFieldExpansion ? ContextValue(m_oDocument, "IndexFields") as IDictionary : null;
			return oFields != null && oFields.Contains(strName) ? oFields : null;
		}

		/// <summary>A property of a context object (late bound, as COM objects are); null when there is none.</summary>
		private static object ContextValue(object oContext, string strProperty)
		{
			if (oContext == null)
			{
				return null;
			}
			try
			{
				return oContext.GetType().InvokeMember(strProperty, BindingFlags.GetProperty | BindingFlags.Public | BindingFlags.Instance, null, oContext, null);
			}
			catch (MissingMemberException)
			{
				return null;
			}
		}

		private static bool TranslateName(string strName, bool bToLocal, out string strTranslated)
		{
			Variable oVariable = Find(strName);
			strTranslated = oVariable == null ? null : bToLocal ? LocalName(oVariable.Name) : oVariable.Name;
			return oVariable != null;
		}

		/// <summary>Translates each variable of the text; false when a macro is neither a variable nor a field (it stays).</summary>
		private bool TranslateText(ref string strText, bool bToLocal)
		{
			bool bAll = true;
			strText = MacroPattern.Replace(strText, oMatch =>
			{
				string strName;
				if (TranslateName(oMatch.Groups[1].Value, bToLocal, out strName))
				{
					return StartDelimiter + strName + EndDelimiter;
				}
				bAll &= IsKnown(oMatch.Groups[1].Value);
				return oMatch.Value;
			});
			return bAll;
		}

		private bool TranslateMacroWithDelimiters(ref string strText, bool bToLocal)
		{
			string strName;
			if (!TranslateName(StripDelimiters(strText), bToLocal, out strName))
			{
				return false;
			}
			strText = StartDelimiter + strName + EndDelimiter;
			return true;
		}
	}
}

/*
 * Exercises VariableInterface: expanding braced macros from batch, document and session objects,
 * checking strings by data type, building the display list and translating macro names. WithBatch
 * assigns anonymous objects as the context that most tests share, and tests read the results
 * through Expand, ExpandMacro and Value. The data type theory switches the current culture to
 * invariant and restores it afterwards, so parsing does not depend on the machine.
 */
using System;
using System.Collections;
using System.Globalization;
using System.Linq;
using Galtarix.FenveLor;
using Galtarix.IObroVia;
using Galtarix.RENLETEC.Configuration;
using Xunit;

namespace Galtarix.FenveLor.Tests
{
	/// <summary>
	/// The facade (VariableInterface, VarNames) over the engine that it loads by name, as a COM
	/// client (part 046's KCLanguageID) creates it.
	/// </summary>
	public class VariableInterfaceTests
	{
		private static VariableInterface WithBatch()
		{
			var oVariables = new VariableInterface();
			// These are anonymous objects, so the values are read through their property names.
			// BatchFields supplies {$Customer}, and IndexFields supplies {Amount} only once index
			// field expansion is on.
			oVariables.BatchDef = new { Name = "Invoices" };
			oVariables.Batch = new { Name = "Invoices 12", ID = 12, BatchFields = new Hashtable { { "Customer", "ACME" } } };
			oVariables.Document = new { ID = 3, ClassName = "Invoice", IndexFields = new Hashtable { { "Amount", "99.50" } } };
			return oVariables;
		}

		[Fact]
		public void ExpandsTheVariablesOfTheContextAndValidatesValues()
		{
			var oVariables = WithBatch();
			// LocalizationID is the decimal LCID of the culture that AscentInfo names.
			Assert.Equal(CultureInfo.GetCultureInfo(AscentInfo.GetCultureInfoName()).LCID.ToString(), oVariables.LocalizationID);
			Assert.Contains("Batch Class Name", ((IEnumerable)oVariables.Names).Cast<string>());
			// The names list has the same count as a fresh VarNames, so the context adds no names.
			Assert.Equal(oVariables.Names.Count, new VarNames().Count);
			string strText = "{Batch Name} ({Batch Class Name}), document {Document ID}";
			// Expand returns true only when every macro got a value: Batch Name gives "Invoices
			// 12", Batch Class Name comes from BatchDef, and Document ID gives 3.
			Assert.True(oVariables.Expand(ref strText));
			Assert.Equal("Invoices 12 (Invoices), document 3", strText);
			Assert.True(oVariables.Validate("42", (int)ObroViaDataTypeEnum.dorvolinInt32));
			Assert.False(oVariables.Validate("4x2", (int)ObroViaDataTypeEnum.dorvolinInt32));
			// Type code 99 makes Validate return false even for "1".
			Assert.False(oVariables.Validate("1", 99));
		}

		[Fact]
		public void MacrosWithoutAValueStayAndExpandReportsThem()
		{
			var oVariables = WithBatch();
			string strText = "{Batch ID}: {User ID} {No Such Variable} {$Customer} {$Region}";
			// Expand returns false while macros stay unexpanded: User ID has no session, No Such
			// Variable is unknown and $Region is not in BatchFields. Batch ID and $Customer are
			// still replaced.
			Assert.False(oVariables.Expand(ref strText));
			Assert.Equal("12: {User ID} {No Such Variable} ACME {$Region}", strText);
			Assert.Equal("{No Such Variable}", oVariables.ExpandMacro("{No Such Variable}"));
			// A known variable with no source yields an empty string, not its macro.
			Assert.Equal("", oVariables.Value("User ID"));
			Assert.True(oVariables.HasMacro("total {Batch Name}"));
			// {Amount} is only a macro once index field expansion is switched on.
			Assert.False(oVariables.HasMacro("total {Amount}"));
		}

		[Fact]
		public void IndexFieldsExpandOnlyWhenSwitchedOnAndTheSessionFallsBackToTheAdminSession()
		{
			var oVariables = WithBatch();
			Assert.Equal("{Amount}", oVariables.ExpandMacro("{Amount}"));
			oVariables.EnableIndexFieldExpansion = true;
			Assert.Equal("99.50", oVariables.ExpandMacro("{Amount}"));
			Assert.True(oVariables.HasMacro("total {Amount}"));

			// The admin session is used while Session is unset. Setting Session takes precedence,
			// and Dispose clears both.
			oVariables.AdminSession = new { UserID = "admin", StationID = "ADMIN-1" };
			Assert.Equal("admin", oVariables.Value("User ID"));
			oVariables.Session = new { UserID = "alice", StationID = "SCAN-1" };
			Assert.Equal("alice", oVariables.Value("User ID"));
			oVariables.Dispose();
			Assert.Equal("", oVariables.Value("User ID"));
		}

		[Fact]
		public void TheDisplayListHoldsTheMacrosThatTheContextWillHave()
		{
			var oVariables = WithBatch();
			// With every flag false, only the user and station macros remain. Splitting on CRLF
			// gives exactly two parts, so there is no trailing separator.
			Assert.Equal(new[] { "{User ID}", "{Station ID}" }, oVariables.GetDisplayList(false, false, false, false).Split(new[] { "\r\n" }, StringSplitOptions.None));
			string[] astrAll = oVariables.GetDisplayList(true, true, true, true).Split(new[] { "\r\n" }, StringSplitOptions.None);
			Assert.Equal(new[] { "{Batch Name}", "{Batch ID}", "{Batch Class Name}", "{Document ID}", "{Document Class Name}", "{User ID}", "{Station ID}", "{$Customer}" }, astrAll);
		}

		/// <summary>
		/// Every bad value fails: null text, a second decimal point, "yes", a February 29 outside a
		/// leap year, and an odd number of hex digits.
		/// </summary>
		[Theory]
		[InlineData(ObroViaDataTypeEnum.DorvolinTypeChar, "any text", null)]
		[InlineData(ObroViaDataTypeEnum.DorvolinTypeDouble, "1.5", "1.5.5")]
		[InlineData(ObroViaDataTypeEnum.DorvolinTypeBoolean, "True", "yes")]
		[InlineData(ObroViaDataTypeEnum.OBROVIA_DT_DATE_TIMESTAMP, "2024-02-29", "2023-02-29")]
		[InlineData(ObroViaDataTypeEnum.DorvolinTypeBinary, "0aFF", "0aF")]
		public void ValuesAreCheckedByDataTypeAndEachDefaultIsValid(ObroViaDataTypeEnum eType, string strGood, string strBad)
		{
			CultureInfo oCulture = CultureInfo.CurrentCulture;
			// With the invariant culture, "1.5" parses with a dot as the decimal separator.
			CultureInfo.CurrentCulture = CultureInfo.InvariantCulture;
			try
			{
				var oVariables = new VariableInterface();
				Assert.True(oVariables.Validate(strGood, (int)eType));
				Assert.False(oVariables.Validate(strBad, (int)eType));
				// The default string for each type passes that type's own check.
				Assert.True(oVariables.Validate(oVariables.GetDefaultForType((int)eType), (int)eType));
			}
			finally
			{
				CultureInfo.CurrentCulture = oCulture;
			}
		}

		[Fact]
		public void TranslationsSwapTheNamesOfVariablesOnly()
		{
			var oVariables = new VariableInterface();
			Assert.True(oVariables.IsUniversalLanguage);
			string strText = "{batch name} {$Customer}";
			// With the universal language, names are matched regardless of case and rewritten in
			// their listed case. Batch field macros are left as they are.
			Assert.True(oVariables.TranslateToLocal(ref strText));
			Assert.Equal("{Batch Name} {$Customer}", strText);
			strText = "{Batch Name} {Unknown}";
			// One unknown name makes the call return false, and the text comes back unchanged,
			// including the known name.
			Assert.False(oVariables.TranslateToUniversal(ref strText));
			Assert.Equal("{Batch Name} {Unknown}", strText);
			Assert.Equal("Station ID", oVariables.TranslateMacroToUniversal("STATION ID"));
			Assert.Equal("Unknown", oVariables.TranslateMacroToLocal("Unknown"));
			strText = "Batch Name";
			// Text without braces is not accepted.
			Assert.False(oVariables.TranslateMacroWithDelimitersToLocal(ref strText));
			strText = "{batch id}";
			Assert.True(oVariables.TranslateMacroWithDelimitersToUniversal(ref strText));
			Assert.Equal("{Batch ID}", strText);
		}
	}
}

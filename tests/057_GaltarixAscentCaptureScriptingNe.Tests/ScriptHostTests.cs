/*
 * Exercises the NetScript host against the compiled InvoiceScripts.dll next to the tests. It
 * covers loading document, folder, field and recognition scripts, firing their events through ref
 * parameters, mapping script exceptions to COMException codes and messages, reaching table cells,
 * and the field-type utility. Documents come from the capture module example's object model built
 * by Invoice, and most tests call Load for a fresh host. The static constructor writes the
 * product's registry folders first. Server is where the generation tests place templates and read
 * generated projects. Those tests also switch development-environment keys in the same registry,
 * shared state that each of them sets itself before generating.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Threading;
using CaptureModuleExample;
using CaptureModuleExample.Admin;
using Galtarix.AscentCapture.Scripting;
using Galtarix.AscentCapture.Scripting.NetScript;
using Microsoft.Win32;
using Xunit;

namespace NetScript.Tests
{
    public class ScriptHostTests
    {
        /// <summary>
        /// The script DLL, the example program and the server folder all sit in the test output
        /// folder.
        /// </summary>
        static readonly string Bin = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string ScriptPath = Path.Combine(Bin, "InvoiceScripts.dll");
        static readonly string Server = Path.Combine(Bin, "server");

        static ScriptHostTests()
        {
            // The install's folders, before the product's settings are first read.
            using (RegistryKey oKey = Registry.LocalMachine.CreateSubKey(@"Software\Galtarix Image Products\Ascent Capture\3.0"))
            {
                // ServerPath roots the AdminDB folders the generator writes to; ExePath is the
                // folder of the program generated projects start, as the project check below
                // expects.
                oKey.SetValue("ServerPath", Server);
                oKey.SetValue("ExePath", "/opt/capture/bin");
            }
        }

        // The validation module's document: index fields, a table field with two rows, a batch field.
        static Document Invoice(out Batch oBatch, out Table oItems, string strAmount = "")
        {
            // The batch field is used by the field-script test. The table's two rows hold 12.50
            // and 7 and are addressed by 1-based row number as #1 and #2.
            oBatch = new Batch();
            oBatch.Fields.Add(new Field("Operator", "Operator Name", "jane"));
            oItems = new Table();
            oItems.Rows.Add(new Row(new Field("Price", "Currency", "12.50", 40, oItems)));
            oItems.Rows.Add(new Row(new Field("Price", "Currency", "7", 40, oItems)));
            // strAmount goes into Amount, so a non-empty value makes Amount_PreField skip that
            // field. Checked By and Box Number start empty for the document and folder scripts to
            // fill or format.
            return new Document(oBatch, new Field("Invoice Number", "Text", "INV-1001"), new Field("Amount", "Currency", strAmount),
                new Field("Price", "Currency", "", 40, oItems), new Field("Checked By", "Text"), new Field("Box Number", "Text"));
        }

        static Galtarix.AscentCapture.Scripting.NetScript.NetScript Load(Document oDocument, string strUser = "jane")
        {
            var oScript = new Galtarix.AscentCapture.Scripting.NetScript.NetScript();
            // strUser reaches the script's m_strUserID; an empty one makes its BatchLoading throw.
            oScript.LoadDocumentScript(oDocument, ScriptPath, ApplicationEnum.Forlux, strUser);
            return oScript;
        }

        static string Value(Document oDocument, string strName) => ((Field)oDocument.IndexFields[strName]).Value;

        [Fact]
        public void ExampleRunsTheValidationModulesPart()
        {
            // The example runs under mono with the script DLL's path as its only argument.
            var oStart = new ProcessStartInfo("mono", $"\"{Path.Combine(Bin, "CaptureModuleExample.exe")}\" \"{ScriptPath}\"")
            {
                UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true
            };
            using (Process oProcess = Process.Start(oStart))
            {
                // All output is read before WaitForExit, so a full output pipe can't block the
                // child while the test waits on it.
                string strOutput = oProcess.StandardOutput.ReadToEnd();
                oProcess.WaitForExit();
                Assert.Equal(0, oProcess.ExitCode);
                // Each line is one step the example prints, in order: batch load, Amount
                // formatting, a failed and a passed validation, table prices, the rejected invoice
                // number with its code, the stamped checker, batch unload, then the batch field
                // script.
                Assert.Equal(new[]
                {
                    "batch loaded for jane",
                    "Amount: shown as 1234.50, skip False",
                    "Amount -5: Amount: Amount must be a number of 0 or more",
                    "Amount 1234.5: accepted",
                    "Amount is 1234.50",
                    "Prices: 12.50, 8.25",
                    "Invoice Number ORDER-7: 0x80040204 Not an invoice: ORDER-7",
                    "Checked By: jane",
                    "batch unloaded",
                    "Operator: Jane Doe; blank accepted: False (The operator's name is required)"
                }, strOutput.Trim().Split('\n'));
            }
        }

        [Fact]
        public void DocumentEventsSkipAsTheScriptSays()
        {
            var oScript = Load(Invoice(out _, out _, "10"));
            bool bSkip = false, bSkipField = false;
            string strMessage = "", strField = "";
            // The handler copies AlreadyProcessed into SaveAndSkip, and the true passed in comes
            // back as bSkip.
            oScript.TriggerDocumentPreProcessing2(true, ref bSkip, ref strMessage, ref strField);
            Assert.True(bSkip);
            Assert.True(oScript.SuppressFieldEventsOnDocClose);

            // Amount holds 10, so its pre-field handler saves and skips just that field. bSkip,
            // true on entry, comes back false, so the host sets both flags on each call.
            Assert.True(oScript.TriggerFieldPreProcessing("Amount", ref bSkip, ref bSkipField, ref strMessage, ref strField));
            Assert.Equal((false, true), (bSkip, bSkipField));
            // COPY makes the handler skip all fields, setting the other flag of the pair.
            oScript.SetIndexFieldValue("Invoice Number", "COPY");
            oScript.TriggerFieldPreProcessing("Invoice Number", ref bSkip, ref bSkipField, ref strMessage, ref strField);
            Assert.Equal((true, false), (bSkip, bSkipField));

            // A field without a variable in the script: no event, the value stays.
            string strDisplay = "x";
            oScript.TriggerFieldFormatting("Checked By", ref strDisplay);
            Assert.Equal("x", strDisplay);
            // An unknown field name gives back the default passed in.
            Assert.Equal("default", oScript.GetIndexFieldValue("No Such Field", "default"));
        }

        [Fact]
        public void ScriptErrorsComeBackAsTheHostMapsThem()
        {
            var oScript = Load(Invoice(out _, out _), "");
            var oFatal = Assert.Throws<COMException>(() => oScript.TriggerBatchLoad());
            // The host rethrows the script's fatal error as a COMException with this HRESULT and
            // the script's message.
            Assert.Equal((unchecked((int)0x80040201), "No user logged on"), (oFatal.ErrorCode, oFatal.Message));

            string strMessage = "", strField = "";
            // A table cell is named by field, #table and 1-based #row, separated by tabs. A
            // validation failure returns false and fills in the message and the bare field name,
            // not the whole path.
            Assert.False(oScript.TriggerFieldPostProcessing("Price\t#Items\t#2", "seven", ref strMessage, ref strField));
            Assert.Equal(("Price must be a number", "Price"), (strMessage, strField));
            // A reject exception comes out as a COMException with its own code, the one the
            // example also prints.
            var oReject = Assert.Throws<COMException>(() => oScript.TriggerFieldPostProcessing("Invoice Number", "X-1", ref strMessage, ref strField));
            Assert.Equal(unchecked((int)0x80040204), oReject.ErrorCode);
        }

        [Fact]
        public void TheNextBatchLoadedAfterAnUnloadKeepsItsScript()
        {
            var oScript = Load(Invoice(out _, out _));
            oScript.TriggerBatchLoad();
            oScript.TriggerBatchUnload();
            // The host is reloaded with a new document after the unload, and the script still
            // formats Amount: 1234.5 becomes 1234.50.
            oScript.LoadDocumentScript(Invoice(out _, out _), ScriptPath, ApplicationEnum.Forlux, "jane");
            Thread.Sleep(500);
            string strDisplay = "1234.5";
            oScript.TriggerFieldFormatting("Amount", ref strDisplay);
            Assert.Equal("1234.50", strDisplay);
        }

        [Fact]
        public void TableCellsAreReadAndWrittenByRowAndDroppedWhenTheRowsChange()
        {
            var oScript = Load(Invoice(out _, out Table oItems));
            // #2 reads the second row, Rows[1]; writing #1 changes the Field object in Rows[0].
            Assert.Equal("7", oScript.GetIndexFieldValue("Price\t#Items\t#2", "?"));
            oScript.SetIndexFieldValue("Price\t#Items\t#1", "13");
            Assert.Equal("13", ((Field)oItems.Rows[0].IndexFields["Price"]).Value);

            // Replacing the row object goes unseen: the host keeps returning the old row's value
            // until TriggerTableRowCountChange is called for that table, after which the new row's
            // 99 is read.
            oItems.Rows[1] = new Row(new Field("Price", "Currency", "99", 40, oItems));
            Assert.Equal("7", oScript.GetIndexFieldValue("Price\t#Items\t#2", "?"));
            oScript.TriggerTableRowCountChange("Items");
            Assert.Equal("99", oScript.GetIndexFieldValue("Price\t#Items\t#2", "?"));
        }

        [Fact]
        public void FolderScriptFormatsSkipsAndRejects()
        {
            var oScript = new Galtarix.AscentCapture.Scripting.NetScript.NetScript();
            // A folder script is loaded with the same document, and the Box class formats Box
            // Number.
            oScript.LoadFolderScript(Invoice(out _, out _), ScriptPath, ApplicationEnum.Forlux, "jane");
            string strDisplay = " 42";
            oScript.TriggerFieldFormatting("Box Number", ref strDisplay);
            Assert.Equal("000042", strDisplay);
            bool bSkip = false;
            // true comes back as a skip, since the handler copies AlreadyProcessed.
            oScript.TriggerFolderPreProcessing(true, ref bSkip);
            Assert.True(bSkip);
            // Data not accepted makes the folder script reject, with the same code as a rejected
            // document.
            var oReject = Assert.Throws<COMException>(() => oScript.TriggerFolderPostProcessing(false));
            Assert.Equal(unchecked((int)0x80040204), oReject.ErrorCode);
        }

        [Fact]
        public void FieldScriptOfABatchFieldFormatsReadsWritesAndValidates()
        {
            Invoice(out Batch oBatch, out _);
            Field oOperator = oBatch.Fields[0];
            var oScript = new Galtarix.AscentCapture.Scripting.NetScript.NetScript();
            // A field script is loaded on a single Field, the batch field, rather than on a
            // document.
            oScript.LoadFieldScript(oOperator, ScriptPath, ApplicationEnum.Forlux, "jane");
            string strDisplay = " john smith ";
            oScript.TriggerFieldFormatting("Operator", ref strDisplay);
            Assert.Equal("John Smith", strDisplay);
            // Writing through the host changes the Field object itself, which is then read back
            // both directly and through the host.
            oScript.SetIndexFieldValue("Operator", strDisplay);
            Assert.Equal("John Smith", oOperator.Value);
            Assert.Equal("John Smith", oScript.GetIndexFieldValue("Operator", "?"));
            string strMessage = "", strField = "";
            // This validation error names no field, so strField stays empty.
            Assert.False(oScript.TriggerFieldPostProcessing("Operator", "", ref strMessage, ref strField));
            Assert.Equal(("The operator's name is required", ""), (strMessage, strField));
        }

        [Fact]
        public void RecognitionScriptSetsValueAndConfidence()
        {
            var oScript = new Galtarix.AscentCapture.Scripting.NetScript.NetScript();
            // Only the DLL is loaded, with no document.
            oScript.LoadRecognitionScript(ScriptPath);
            bool bImageFileRequired = false, bSkip = false;
            oScript.TriggerRecognitionLoading(ref bImageFileRequired);
            Assert.True(bImageFileRequired);
            int nConfidence = 80, nHoriz = 3, nVert = 4;
            string strValue = "";
            // The empty search text, the argument before strValue, leads to a skip with value
            // "none".
            oScript.TriggerRecognitionPreProcessing(ref nConfidence, "zone.tif", ref nHoriz, ref nVert, ref bSkip, "", ref strValue);
            Assert.Equal((true, "none"), (bSkip, strValue));
            strValue = " 1234 ";
            // A whole number after trimming keeps confidence 80 and leaves the position values
            // untouched.
            oScript.TriggerRecognitionPostProcessing(ref nConfidence, "zone.tif", ref nHoriz, ref nVert, "total", ref strValue);
            Assert.Equal(("1234", 80, 3, 4), (strValue, nConfidence, nHoriz, nVert));
            strValue = "12a4";
            oScript.TriggerRecognitionPostProcessing(ref nConfidence, "zone.tif", ref nHoriz, ref nVert, "total", ref strValue);
            // "12a4" is not a whole number, so 80 is halved to 40.
            Assert.Equal(40, nConfidence);
            // With no document loaded, reads give back the default.
            Assert.Equal("dflt", oScript.GetIndexFieldValue("Amount", "dflt"));
        }

        [Fact]
        public void ManagedScriptsAndNetworkPathsAreTold()
        {
            var oScript = new Galtarix.AscentCapture.Scripting.NetScript.NetScript();
            // An existing .NET script DLL counts as managed and a blank path doesn't; a UNC path
            // counts as a network path and a Unix root doesn't.
            Assert.True(oScript.IsManagedScripting(ScriptPath));
            Assert.False(oScript.IsManagedScripting(" "));
            Assert.True(oScript.IsNetworkPath(@"\\server\Capture\Scripts"));
            Assert.False(oScript.IsNetworkPath("/"));
        }

        [Fact]
        public void FieldTypesAreFormattedAndValidated()
        {
            // Invariant culture fixes the separators and the date and time patterns the results
            // below depend on.
            Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            var oUtility = new NetScriptUtility();
            string s = "1,234.567";
            // The separator is dropped and the value is rounded to two decimals: 1,234.567 becomes
            // 1234.57 within (10, 2).
            Assert.True(oUtility.FormatDecimal(ref s, 10, 2));
            Assert.Equal("1234.57", s);
            s = "123456.7";
            // 123456.7 fails against (6, 2) even though it has only one decimal.
            Assert.False(oUtility.ValidateDecimal(ref s, 6, 2));
            s = "1e3";
            // Exponent notation is accepted and written out in full, so 1e3 becomes 1000; 1e39
            // fails as a real.
            Assert.True(oUtility.FormatDouble(ref s));
            Assert.Equal("1000", s);
            s = "1e39";
            Assert.False(oUtility.ValidateReal(ref s));
            s = " 0042";
            // Spaces and leading zeros are dropped.
            Assert.True(oUtility.FormatInteger(ref s));
            Assert.Equal("42", s);
            s = "40000";
            // 40000 fails as a small integer.
            Assert.False(oUtility.ValidateSmallInteger(ref s));
            s = "2024-02-03";
            // An ISO date comes out in the invariant culture's month/day/year pattern, and a
            // thirtieth of February fails.
            Assert.True(oUtility.FormatDate(ref s));
            Assert.Equal("02/03/2024", s);
            s = "2024-02-30";
            Assert.False(oUtility.ValidateDate(ref s));
            s = "1:05 PM";
            // A 12-hour time with PM becomes the 24-hour HH:mm:ss form.
            Assert.True(oUtility.FormatTime(ref s));
            Assert.Equal("13:05:00", s);
            s = "abcdef";
            // Six chars fail against a limit of 5, while an empty string passes as an integer.
            Assert.False(oUtility.ValidateVarChar(ref s, 5));
            s = "";
            Assert.True(oUtility.ValidateInteger(ref s));
        }
        // An Express edition of each language, as its install records it, or none.
        static void SetDevelopmentEnvironment(bool bInstalled)
        {
            // The keys of both express editions at version 14.0 are written or deleted together;
            // DeleteSubKeyTree with false doesn't throw when a key is absent.
            foreach (string strEdition in new[] { "VBExpress", "VCSExpress" })
            {
                string strKey = @"SOFTWARE\Microsoft\" + strEdition + @"\14.0";
                if (bInstalled)
                    Registry.LocalMachine.CreateSubKey(strKey).SetValue("InstallDir", "/opt/vs");
                else
                    Registry.LocalMachine.DeleteSubKeyTree(strKey, false);
            }
        }

        static string Generate(ScriptLanguageEnum eLanguage, int nScriptID)
        {
            // The script ID in 8 hex digits names the folder, 1 becoming 00000001, and any folder
            // left by an earlier run is deleted first.
            string strFolder = Path.Combine(Server, "AdminDB", "Scripts", nScriptID.ToString("x8"));
            if (Directory.Exists(strFolder))
                Directory.Delete(strFolder, true);
            // One document class, Invoice, has two index fields, one of which begins with a digit.
            var oAdmin = new AdminApplication(new DocumentClass("Invoice", new[] { "Invoice Number", "1st Due Date" }));
            new NetScriptGenerator { ScriptLanguage = eLanguage }.GenerateDocumentScript(oAdmin, "Invoice", "Invoice", "Invoice Script", nScriptID);
            // The generated project is read from a subfolder named after the script name with its
            // space turned into an underscore.
            return Path.Combine(strFolder, "Invoice_Script");
        }

        [Fact]
        public void DocumentScriptProjectsAreMadeFromTheTemplatesInVBAndCSharp()
        {
            // Generation needs the development-environment keys, so they are set first. Each
            // template folder then gets one project file whose placeholders the generator
            // replaces.
            SetDevelopmentEnvironment(true);
            foreach (string strTemplate in new[] { "VB2015Template", "CS2015Template" })
            {
                string strFolder = Path.Combine(Server, "AdminDB", "Scripts", strTemplate);
                Directory.CreateDirectory(strFolder);
                File.WriteAllText(Path.Combine(strFolder, "Template.proj"),
                    "%SCRIPT_NAME% %PROJECT_GUID% %ASSEMBLY_GUID% %START_PROGRAM% %YEAR%");
            }
            string strVB = Generate(ScriptLanguageEnum.VB, 1), strCSharp = Generate(ScriptLanguageEnum.CSharp, 2);

            // Every placeholder must be replaced: the script name, a braced upper-case GUID, a
            // lower-case GUID without braces, ExePath's Index.exe, and the current year.
            var oProject = new Regex(@"^Invoice \{[0-9A-F-]{36}\} [0-9a-f-]{36} /opt/capture/bin/Index.exe " + DateTime.Now.Year + "$");
            Assert.Matches(oProject, File.ReadAllText(Path.Combine(strVB, "Invoice.proj")));
            Assert.Matches(oProject, File.ReadAllText(Path.Combine(strCSharp, "Invoice.proj")));
            string strVBCode = File.ReadAllText(Path.Combine(strVB, "Invoice.vb"));
            Assert.Contains("Imports Galtarix.AscentCapture.NetScripting", strVBCode);
            Assert.Contains("Inherits DocumentValidationScript", strVBCode);
            // VB field names that begin with a digit get an underscore prefix and have their
            // spaces turned into underscores: 1st Due Date becomes _1st_Due_Date.
            Assert.Contains("<IndexFieldVariableAttribute(\"1st Due Date\")> _", strVBCode);
            Assert.Contains("Dim WithEvents _1st_Due_Date As FieldScript", strVBCode);
            string strCSharpCode = File.ReadAllText(Path.Combine(strCSharp, "Invoice.cs"));
            Assert.Contains("public class Invoice : DocumentValidationScript", strCSharpCode);
            // C# turns spaces into underscores the same way.
            Assert.Contains("FieldScript Invoice_Number;", strCSharpCode);
            Assert.Contains(": base(bIsValidation, strUserID, strLocaleName)", strCSharpCode);
        }

        [Fact]
        public void WithoutADevelopmentEnvironmentNoProjectIsMade()
        {
            SetDevelopmentEnvironment(false);
            // With the keys removed, generating throws and leaves no folder for script ID 3.
            Assert.Throws<InvalidOperationException>(() => Generate(ScriptLanguageEnum.CSharp, 3));
            Assert.False(Directory.Exists(Path.Combine(Server, "AdminDB", "Scripts", "00000003")));
        }
    }
}

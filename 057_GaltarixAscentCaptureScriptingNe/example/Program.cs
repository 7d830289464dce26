// README example of part 057: the validation module's part. It hands a document (index fields, a
// table field with two rows) and a batch field to the script host, fires the script's events in
// the module's order and prints what comes back.
//   CaptureModuleExample.exe <script assembly>
// With "generate", the administration module's part: a document script project for a document
// class with the given index fields, from the template under <ServerPath>\AdminDB\Scripts.
//   CaptureModuleExample.exe generate VB|CSharp <document class> <index field>...
using System;
using System.IO;
using System.Linq;
using CaptureModuleExample.Admin;
using Galtarix.RENLETEC.Configuration;
using Galtarix.AscentCapture.Scripting;
using Galtarix.AscentCapture.Scripting.NetScript;

namespace CaptureModuleExample
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            if (args[0] == "generate")
            {
                var oGenerator = new NetScriptGenerator { ScriptLanguage = (ScriptLanguageEnum)Enum.Parse(typeof(ScriptLanguageEnum), args[1]) };
                oGenerator.GenerateDocumentScript(new AdminApplication(new DocumentClass(args[2], args.Skip(3))), args[2], args[2], args[2] + " Script", 255);
                foreach (string strFile in Directory.GetFiles(Path.Combine(AscentInfo.ServerPath, "AdminDB", "Scripts", "000000ff"), "*", SearchOption.AllDirectories))
                    Console.WriteLine(strFile);
                return 0;
            }
            var oBatch = new Batch();
            var oOperator = new Field("Operator", "Operator Name", " jane doe ");
            oBatch.Fields.Add(oOperator);
            var oItems = new Table();
            oItems.Rows.Add(new Row(new Field("Price", "Currency", "12.50", 40, oItems)));
            oItems.Rows.Add(new Row(new Field("Price", "Currency", "7", 40, oItems)));
            var oDocument = new Document(oBatch, new Field("Invoice Number", "Text", "INV-1001"),
                new Field("Amount", "Currency"), new Field("Price", "Currency", "", 40, oItems), new Field("Checked By", "Text"));
            string strMessage = "", strField = "";
            // A COM client releases the host and never disposes it; the batch's unload releases
            // what the host holds.
            {
                var oScript = new NetScript();
                oScript.LoadDocumentScript(oDocument, args[0], ApplicationEnum.Forlux, "jane");
                oScript.TriggerBatchLoad();
                bool bSkip = false, bSkipField = false;
                oScript.TriggerDocumentPreProcessing2(false, ref bSkip, ref strMessage, ref strField);
                string strDisplay = "1234.5";
                oScript.TriggerFieldFormatting("Amount", ref strDisplay);
                oScript.TriggerFieldPreProcessing("Amount", ref bSkip, ref bSkipField, ref strMessage, ref strField);
                Console.WriteLine($"Amount: shown as {strDisplay}, skip {bSkipField}");
                foreach (string strEntered in new[] { "-5", "1234.5" })
                {
                    bool bValid = oScript.TriggerFieldPostProcessing("Amount", strEntered, ref strMessage, ref strField);
                    Console.WriteLine(bValid ? $"Amount {strEntered}: accepted" : $"Amount {strEntered}: {strField}: {strMessage}");
                }
                Console.WriteLine("Amount is " + oScript.GetIndexFieldValue("Amount", "?"));
                oScript.SetIndexFieldValue("Price\t#Items\t#2", "8.25");
                Console.WriteLine($"Prices: {oScript.GetIndexFieldValue("Price\t#Items\t#1", "?")}, {oScript.GetIndexFieldValue("Price\t#Items\t#2", "?")}");
                try
                {
                    oScript.TriggerFieldPostProcessing("Invoice Number", "ORDER-7", ref strMessage, ref strField);
                }
                catch (System.Runtime.InteropServices.COMException e)
                {
                    Console.WriteLine($"Invoice Number ORDER-7: 0x{e.ErrorCode:X8} {e.Message}");
                }
                oScript.TriggerDocumentPostProcessing2(true, ref strMessage, ref strField);
                Console.WriteLine("Checked By: " + ((Field)oDocument.IndexFields["Checked By"]).Value);
                oScript.TriggerBatchUnload();
            }
            {
                var oScript = new NetScript();
                oScript.LoadFieldScript(oOperator, args[0], ApplicationEnum.Forlux, "jane");
                string strDisplay = oOperator.Value;
                oScript.TriggerFieldFormatting("Operator", ref strDisplay);
                oScript.SetIndexFieldValue("Operator", strDisplay);
                bool bValid = oScript.TriggerFieldPostProcessing("Operator", " ", ref strMessage, ref strField);
                Console.WriteLine($"Operator: {oOperator.Value}; blank accepted: {bValid} ({strMessage})");
            }
            return 0;
        }
    }
}

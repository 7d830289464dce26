using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Xsl;
using Autodesk.AutoCAD.RecoverAll;
using CadHostTests;
using Xunit;

namespace RecoverAll.Tests
{
    /// <summary>
    /// RECOVERALL through the CadHost runner on host.dwg, which references site.dwg (with a damaged record)
    /// and survey-missing.dwg (not there). Each test works on copies in a folder of its own.
    /// </summary>
    public class RecoverAllTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory;
        static readonly string Plugin = Path.Combine(Dir, "AcRecoverAll.dll");

        static string Copies()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            foreach (string f in new[] { "host.dwg", "site.dwg" })
                File.Copy(Path.Combine(Dir, f), Path.Combine(dir, f));
            return dir;
        }

        static T Find<T>(Form form, string name) where T : Control => (T)form.Controls.Find(name, true).Single();

        /// <summary>
        /// One run of the command with its dialogs, the report built from what it recovered, then the LISP twin. Under Mono the
        /// report dialog stops in its Load (its icons are WPF resources), after which Mono shows no further modal dialog in the
        /// process: so the dialogs' run comes first, and the report's content is built as its Load builds it (BuildSection for
        /// each drawing, with its audit log, and the report's XSLT).
        /// </summary>
        [Fact]
        public void RecoverAllRecoversTheDrawingAndItsXrefsAndReportsEach()
        {
            string dir = Copies();
            bool cancelEnabledBefore = false, cancelEnabledAfter = true;
            string missingCaption = null;
            var run = HostRun.Run(new[] { "--drawing", Path.Combine(dir, "host.dwg"), Plugin, "RECOVERALL" },
                Path.Combine(dir, "nothere.dwg") + "\n" + Path.Combine(dir, "host.dwg") + "\n", false,
                warning =>
                {
                    cancelEnabledBefore = Find<Button>(warning, "button1002").Enabled;
                    Find<CheckBox>(warning, "verificationCheckBox").Checked = true;
                    cancelEnabledAfter = Find<Button>(warning, "button1002").Enabled;
                    Find<Button>(warning, "button1001").PerformClick();
                },
                box =>
                {
                    missingCaption = box.Text;
                    box.Controls.OfType<Button>().First().PerformClick();
                });
            Assert.True(run.unused == 0, run.output);
            Assert.True(cancelEnabledBefore);
            Assert.False(cancelEnabledAfter);
            Assert.Equal("Select the drawing to recover", missingCaption);

            // The host stand-in recovered both drawings (audit logs beside them) and saved them (the old ones kept as .bak).
            Assert.Contains("0 errors found", File.ReadAllText(Path.Combine(dir, "host.adt")));
            string siteLog = File.ReadAllText(Path.Combine(dir, "site.adt"));
            Assert.Contains("Line 4: LINE 61 *Model_Space Walls 0,0,0 #bad# 0,20,0 - unknown record: left out", siteLog);
            Assert.Contains("1 errors found, 1 fixed", siteLog);
            Assert.True(File.Exists(Path.Combine(dir, "site.bak")));
            Assert.DoesNotContain("#bad#", File.ReadAllText(Path.Combine(dir, "site.dwg")));
            Assert.Contains("XREF SURVEY survey-missing.dwg", File.ReadAllText(Path.Combine(dir, "host.dwg")));

            string report = Report(Path.Combine(dir, "host.dwg"), Path.Combine(dir, "site.dwg"), Path.Combine(dir, "survey-missing.dwg"));
            Assert.Contains("<td>host.dwg</td>", report);
            Assert.Contains("<td>site.dwg</td>", report);
            Assert.Contains("Line 4: LINE 61 *Model_Space Walls 0,0,0 #bad# 0,20,0 - unknown record: left out", report);
            Assert.Contains("<td>survey-missing.dwg</td>", report);
            Assert.Contains("The drawing file was not found.", report);
            Assert.Equal(2, report.Split(new[] { "src=\"Base64Image_OK\"" }, StringSplitOptions.None).Length - 1);

            File.WriteAllText(Path.Combine(dir, "start.dwg"), "SYSVAR CMDDIA 0\n");
            File.WriteAllText(Path.Combine(dir, "plain.dwg"), "LINE 20 *Model_Space 0 0,0,0 1,1,0\nLINE 21 nowhere 0 0,0,0 1,1,0\n");
            run = HostRun.Run(new[] { "--drawing", Path.Combine(dir, "start.dwg"), Plugin, "(RECOVERALL)" }, Path.Combine(dir, "plain.dwg") + "\n", false);
            Assert.Contains("Select the drawing to recover", run.output);
            Assert.Contains("Line 2: LINE 21 nowhere", File.ReadAllText(Path.Combine(dir, "plain.adt")));
            Assert.DoesNotContain("nowhere", File.ReadAllText(Path.Combine(dir, "plain.dwg")));
        }

        /// <summary>The report's HTML as the dialog's Load makes it, for the host drawing and its xrefs (the last one not found).</summary>
        static string Report(string host, string xref, string missingXref)
        {
            string xml;
            using (var dialog = new ReportLogDialog())
            using (var stream = new MemoryStream())
            {
                var writer = new XmlTextWriter(stream, Encoding.UTF8);
                writer.WriteStartElement("Report");
                MethodInfo build = typeof(ReportLogDialog).GetMethod("BuildSection", BindingFlags.NonPublic | BindingFlags.Instance);
                build.Invoke(dialog, new object[] { writer, true, host, null });
                build.Invoke(dialog, new object[] { writer, false, xref, null });
                build.Invoke(dialog, new object[] { writer, false, missingXref, "The drawing file was not found." });
                writer.WriteEndElement();
                writer.Flush();
                xml = Encoding.UTF8.GetString(stream.ToArray());
            }
            Type resources = typeof(ReportLogDialog).Assembly.GetType("Autodesk.AutoCAD.RecoverAll.LocalResources");
            string xslt = (string)resources.GetProperty("XSLTFile1", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null);
            var transform = new XslCompiledTransform();
            transform.Load(new XmlTextReader(xslt, XmlNodeType.Document, null));
            var args = new XsltArgumentList();
            foreach (string p in new[] { "DrawingHeader", "PathHeader", "Base64Image_OK", "Base64Image_Error", "Base64Image_Plus", "Base64Image_Minus" })
                args.AddParam(p, "", p);
            var html = new StringBuilder();
            using (var output = XmlWriter.Create(html, new XmlWriterSettings { OmitXmlDeclaration = true, ConformanceLevel = ConformanceLevel.Auto }))
                transform.Transform(new XmlTextReader(new StringReader(xml.TrimStart('\uFEFF'))), args, output);
            return html.ToString();
        }
    }
}

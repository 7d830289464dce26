using System;
using System.Globalization;
using System.IO;
using System.Threading;
using Galtarix.VRS.Administration.Console.Tools;
using Xunit;

namespace Tools.Tests
{
    /// <summary>
    /// The help pages are looked up in the machine-wide data folder, Galtarix\Vrs\Help\VRS\culture\Help.html.
    /// </summary>
    public class HelpTests : IDisposable
    {
        static readonly string Galtarix = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Galtarix";
        static readonly string HelpRoot = Galtarix + "\\Vrs\\Help\\VRS\\";
        readonly CultureInfo m_culture = Thread.CurrentThread.CurrentUICulture;
        readonly bool m_hadGaltarix = Directory.Exists(Galtarix);
        readonly bool m_hadGermanHelp = Directory.Exists(HelpRoot + "de");
        readonly HelpManager m_help;

        public HelpTests()
        {
            m_help = HelpManager.CreateInstance();
        }

        public void Dispose()
        {
            Thread.CurrentThread.CurrentUICulture = m_culture;
            if (!m_hadGaltarix)
            {
                Directory.Delete(Galtarix, true);
            }
            else if (!m_hadGermanHelp)
            {
                Directory.Delete(HelpRoot + "de", true);
            }
        }

        [Fact]
        public void SectionHelpIsLookedUpInTheFolderOfTheLanguageOrItsParent()
        {
            Directory.CreateDirectory(HelpRoot + "de");
            File.WriteAllText(HelpRoot + "de\\Help.html", "<html>Hilfe</html>");

            // de-AT has no folder: its parent language de is used, and the page is handed on to the
            // program that opens .html files (there is none here).
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("de-AT");
            Exception opening = Record.Exception(() => m_help.ShowHelp(HelpID.Registration));
            Assert.IsNotType<FileNotFoundException>(opening);

            // fr-FR has neither: English is used, whose page is not installed.
            Thread.CurrentThread.CurrentUICulture = new CultureInfo("fr-FR");
            FileNotFoundException missing = Assert.Throws<FileNotFoundException>(() => m_help.ShowHelp(HelpID.About));
            Assert.Contains("VRS\\en\\Help.html", missing.Message);
        }
    }
}

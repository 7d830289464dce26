// Stand-in for the CAD system: the host's commands that a plug-in sends as text
// (Document.SendStringToExecute), run as the CAD system runs them, with their command events:
//   _-etransmit _create <zip>   packs the drawing file into the zip (the drawing alone: the stand-in's
//                               drawings have no references to bring along)
//   _qsave                      saves the drawing to its file, as the host's QSAVE does (unmodified: DBMOD 0)
// Other text is only shown on the command line.
using System;
using System.IO;
using System.IO.Compression;
using Autodesk.AutoCAD.ApplicationServices;

namespace CadHost
{
    internal static class SentCommands
    {
        internal static void Run(Document document, string text)
        {
            string[] words = text.Trim().Split(new[] { ' ' }, 3, StringSplitOptions.RemoveEmptyEntries);
            if (words.Length == 0)
                return;
            string name = words[0].TrimStart('_').ToUpperInvariant();
            if (name == "-ETRANSMIT")
            {
                if (words.Length < 3 || !words[1].TrimStart('_').Equals("create", StringComparison.OrdinalIgnoreCase))
                    Done(document, name, 1, "no package made");
                else
                    Done(document, name, Try(() => Pack(document.Database.Filename, words[2].Trim())));
            }
            else if (name == "QSAVE")
                Done(document, name, Try(() =>
                {
                    if (document.IsReadOnly || document.Database.Filename == "")
                        throw new IOException("the drawing can't be saved under its name");
                    document.Database.Save(document.Database.Filename);
                }));
        }

        private static void Pack(string drawing, string zip)
        {
            if (!File.Exists(drawing))
                throw new FileNotFoundException("the drawing has no file", drawing);
            using (ZipArchive archive = ZipFile.Open(zip, ZipArchiveMode.Create))
                archive.CreateEntryFromFile(drawing, Path.GetFileName(drawing.Replace('\\', '/')));
        }

        private static string Try(Action action)
        {
            try
            {
                action();
                return null;
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is InvalidDataException)
            {
                return ex.Message;
            }
        }

        private static void Done(Document document, string name, string error)
        {
            Done(document, name, error == null ? 0 : 2, error);
        }

        private static void Done(Document document, string name, int outcome, string error)
        {
            if (error != null)
                document.Editor.WriteMessage("; error: " + name + ": " + error + "\n");
            document.OnCommandDone(name, outcome);
        }
    }
}

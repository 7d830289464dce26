/*
 * Backs the MLEDIT and MLSTYLE commands, each of which shows a modal dialog. MLEDIT passes the
 * dialog's selection on for processing. MLSTYLE hands the last file name into its dialog and keeps
 * whatever name the dialog ends with. Helper classes open context help, list the drawing's
 * multiline styles in name order, and check a new name against a sorted list.
 */
using System;
using System.Collections;
using System.Diagnostics;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.AutoCAD.AltaTix
{
    internal class HelpUtil
    {
        const string MLEDIT_HELP_TOPIC = "multiline_edit_tools_dialog";
        const string MLSTYLE_HELP_TOPIC = "multiline_styles_dialog";
        const string MLSTYLELOAD_HELP_TOPIC = "load_multiline_styles_dialog";
        const string MLSTYLEMODIFY_HELP_TOPIC = "NewMultilineStyleDialog";
        const string MLSTYLENEW_HELP_TOPIC = "CreateNewMultilineStyleDialog";

        internal static void InvokeMleditHelp()
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, MLEDIT_HELP_TOPIC);
        }

        internal static void InvokeMlstyleHelp()
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, MLSTYLE_HELP_TOPIC);
        }

        internal static void InvokeMlstyleLoadHelp()
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, MLSTYLELOAD_HELP_TOPIC);
        }

        internal static void InvokeMlstyleNewHelp()
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, MLSTYLENEW_HELP_TOPIC);
        }

        internal static void InvokeMlstyleModifyHelp()
        {
            Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, MLSTYLEMODIFY_HELP_TOPIC);
        }
    }

    class Util
    {
        /// <summary>
        /// Calls vanish from builds without DEBUG. Each dictionary entry is opened and cast to
        /// MlineStyle, so any entry that is not one throws; the transaction is never committed.
        /// </summary>
        [Conditional("DEBUG")]
        internal static void AssertStyleDictionaryIsValid()
        {
            Autodesk.AutoCAD.DatabaseServices.Database db = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Database;
            using (Transaction t = db.TransactionManager.StartTransaction())
            {
                ObjectId styleDictId = db.MLStyleDictionaryId;
                DBDictionary styleDict = t.GetObject(styleDictId, OpenMode.ForRead) as DBDictionary;
                System.Globalization.CultureInfo culture = Autodesk.AutoCAD.Internal.ResourceUtil.GetCultureInfo();
                foreach (DBDictionaryEntry item in styleDict)
                {
                    System.Collections.DictionaryEntry de = (System.Collections.DictionaryEntry)item;
                    string styleNameKey = (string)de.Key;
                    ObjectId styleId = (ObjectId)de.Value;

                    MlineStyle mlStyle = (MlineStyle)t.GetObject(styleId, OpenMode.ForRead);
                    string styleName = mlStyle.Name;
                    mlStyle.Dispose();
                }
            }
        }

        /// <summary>
        /// The binary search looks up the upper-cased name, so sortedStyleNames must hold
        /// upper-cased names sorted by the default comparer for the case-insensitive match to work.
        /// </summary>
        internal static bool IsValidName(string name, string[] sortedStyleNames)
        {
            if (!Autodesk.AutoCAD.Internal.MlinesMgdServices.IsValidStyleName(name)) return false;
            System.Globalization.CultureInfo culture = Autodesk.AutoCAD.Internal.ResourceUtil.GetCultureInfo();
            int i = Array.BinarySearch(sortedStyleNames, name.ToUpper(culture));
            if (i >= 0) return false; // Invalid: exact match required (case insensitive)

            return true;
        }

        internal static void GetOrderedStyleIds(Autodesk.AutoCAD.DatabaseServices.Database database,
                                                out ObjectId[] styleIds, out string[] styleNames)
        {
            styleIds = null;
            styleNames = null;
            using (Transaction t = database.TransactionManager.StartTransaction())
            {
                ObjectId styleDictId = database.MLStyleDictionaryId;
                DBDictionary styleDict = t.GetObject(styleDictId, OpenMode.ForRead) as DBDictionary;
                styleNames = new string[styleDict.Count];
                styleIds = new ObjectId[styleDict.Count];
                int i = 0;
                foreach (DBDictionaryEntry item in styleDict)
                {
                    System.Collections.DictionaryEntry de = (System.Collections.DictionaryEntry)item;
                    styleIds[i] = (ObjectId)de.Value;
                    MlineStyle mlStyle = (MlineStyle)t.GetObject(styleIds[i], OpenMode.ForRead);
                    styleNames[i] = mlStyle.Name;
                    i++;
                }

                // Sorting names with the ids as items keeps styleIds[i] paired with styleNames[i]:
                // names B, A with ids idB, idA become A, B with idA, idB.
                Array.Sort(styleNames, styleIds);
                // Only read access was used, so committing leaves the database unchanged.
                t.Commit();
            }
        }
    }

    public class Commands
    { 
        /// <summary>
        /// Lives on the Commands instance, so one MLSTYLE run passes its file name to the next;
        /// starts as null.
        /// </summary>
        private string currentMlnFilename_;

        ////////////////////////////////////////////////////////////////
        //
        // Constructors
        //
        
        public Commands()
        {
            currentMlnFilename_ = null;
        }

        ////////////////////////////////////////////////////////////////
        //
        // Commands
        //
        [CommandMethod("MlinesUICommands", "MLEDIT", "mledit", CommandFlags.Modal)]
        public void MLEditCmd()
        {
            using (MlineEditForm dlg = new MlineEditForm())
            {
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(dlg);
                // Selection is read after the dialog closes but before the using block disposes
                // the form, and it is passed on however the dialog was closed.
                Autodesk.AutoCAD.Internal.MlinesMgdServices.ProcessMlEditCommand(dlg.Selection);
            }
        }

        [CommandMethod("MlinesUICommands", "MLSTYLE", "mlstyle", CommandFlags.Modal)]
        public void MLStyleCmd()
        {
            using (MlineStyleForm dlg = new MlineStyleForm())
            {
                // Set before Initialize and read back after the dialog closes, so a file chosen
                // there becomes the default for the next run.
                dlg.CurrentMlnFilename = currentMlnFilename_;
                dlg.Initialize();
                Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(dlg);
                currentMlnFilename_ = dlg.CurrentMlnFilename;
            }
        }
    }
}

/*
 * Adds a data extraction entry to AutoCAD's right-click menu that converts one selected legacy
 * extraction table into a table driven by a data link. Each time the menu pops up, OnUpdateMenu
 * reads the implied (pick-first) selection and shows the entry only when that selection holds
 * exactly one DxTable; the upgrade item is greyed out while the block editor is open. Clicking the
 * item checks the selection again, asks the user to confirm, and passes each table to
 * UpgradeDxTable. That method writes the table's extraction settings to a chosen .dxex file. It
 * then rebuilds the table around a new data link inside one transaction and one undo group, and
 * finally clears the legacy data.
 */
using System;
using System.Text;
using System.Collections;
using System.IO;
using System.Windows.Forms;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Windows.ToolPalette;
using MenuItem = Autodesk.AutoCAD.Windows.MenuItem;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Context menu extension with a single submenu, m_menuMain, that holds the upgrade command;
    /// the submenu is added to or removed from the extension's own items on each popup rather than
    /// fixed once.
    /// </summary>
    public class AcDxTableMenu : Autodesk.AutoCAD.Windows.ContextMenuExtension
    {
        /// <summary>
        /// Builds the menu tree once; the same two MenuItem objects are reused on every popup, so
        /// OnUpdateMenu only toggles whether the submenu is present and whether the upgrade item is
        /// enabled.
        /// </summary>
        public AcDxTableMenu()
        {
            Title = LocalResources.GetString("ContextMenu.Title");

            // Connect a method to happen when the context menu is about to popup. Usually this happens when the right mouse button is pressed.
            // ===========================================================================================================
            Popup += new EventHandler(OnUpdateMenu);

            // Create all of the menu items that will be found in the context menu
            // ===========================================================================================================

            m_menuUpgrade = new MenuItem(LocalResources.GetString("MenuItem.UpgradeDxTable"));
            m_menuUpgrade.Click += new EventHandler(OnUpgradeDxTable);

            // Create the main data extraction menu
            m_menuMain = new MenuItem(LocalResources.GetString("ContextMenu.Title"));

            // populate the menus with the menu items that were just created
            m_menuMain.MenuItems.Add(m_menuUpgrade);
       }
    #region Properties & member variables
        /// <summary>
        /// Command item that starts the upgrade; its Enabled state is set again on every popup that
        /// shows the submenu.
        /// </summary>
        private MenuItem m_menuUpgrade = null;
        /// <summary>
        /// Submenu carrying the same title as the extension; it is the only item this class adds to
        /// or removes from the context menu.
        /// </summary>
        private MenuItem m_menuMain = null;
    #endregion

    #region Events
       // Decide what menu commands to include when the context menu pops-up.
       private void OnUpdateMenu(Object o, System.EventArgs e)
       {
            // The sender is this extension, so cm.MenuItems is the item list of the popup being
            // shown.
            ContextMenuExtension cm = (ContextMenuExtension)o;

            Autodesk.AutoCAD.EditorInput.Editor ed =
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            // SelectImplied returns the objects that were already selected before the right-click;
            // it does not prompt the user.
            PromptSelectionResult selectionRequest = ed.SelectImplied();
            // When there is no pick-first selection the status is not OK, and the menu keeps
            // whatever items the previous popup left in place.
            if (selectionRequest.Status == PromptStatus.OK)
            {
                ObjectId[] ids = selectionRequest.Value.GetObjectIds();
                // Null here means at least one selected object is not a DxTable.
                ArrayList selectedDxTables = SelectedDxTableIds(ids);

                // Only DxTables.
                if(selectedDxTables == null || selectedDxTables.Count == 0 || selectedDxTables.Count > 1)
                {
                    // Zero, several or mixed selections remove the submenu; for example two
                    // selected DxTables give a count of 2 and hide it, and one DxTable plus a line
                    // gives null and hides it.
                    if (cm.MenuItems.Contains(m_menuMain))
                    {
                        cm.MenuItems.Remove(m_menuMain);
                    }
                    return;
                }

                // BLOCKEDITOR is read and converted, so any nonzero value counts as the block
                // editor being open; the upgrade item is then shown disabled rather than hidden.
                bool bEditingClosedBlock = Convert.ToBoolean(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR"));
                m_menuUpgrade.Enabled = (bEditingClosedBlock) ? false : true;
                // The Contains check keeps the submenu from being added a second time when the
                // menu pops up repeatedly.
                if (!cm.MenuItems.Contains(m_menuMain))
                {
                    cm.MenuItems.Add(m_menuMain);
                }
            }
       }

       /// <summary>
       /// Reads the implied selection again, because the menu keeps no record of what was selected
       /// when it popped up.
       /// </summary>
       protected void OnUpgradeDxTable(Object o, EventArgs e)
       {
            Autodesk.AutoCAD.EditorInput.Editor ed =
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            PromptSelectionResult selectionRequest = ed.SelectImplied();
            if (selectionRequest.Status == PromptStatus.OK)
            {
                ObjectId[] ids = selectionRequest.Value.GetObjectIds();
                ArrayList selectedDxTables = SelectedDxTableIds(ids);
                // A mixed selection stops here; a selection made only of DxTables goes on at any
                // size, although the menu itself only appears for exactly one.
                if(selectedDxTables == null) return;

                // Check with user if it is okay to modify the selected table.
                string message =
                    LocalResources.GetString("ConvertLegacyTable.Message");
                string caption =
                    LocalResources.GetString("ConvertLegacyTable.Caption");
                // Any answer but Yes, including closing the box, cancels before any table or file
                // is touched.
                if(DialogResult.Yes !=
                    MessageBox.Show(message, caption, MessageBoxButtons.YesNo, MessageBoxIcon.Question))
                {
                    return;
                }

                foreach(object selected in selectedDxTables)
                {
                    ObjectId idSelected = (ObjectId)selected;
                    // Create can give null for an id it cannot wrap; such ids are skipped and the
                    // loop goes on with the rest.
                    DxTableWrapper dxTable = DxTableWrapper.Create(idSelected);
                    if (null != dxTable)
                    {
                        UpgradeDxTable(dxTable);
                    }
                }
            }
       }
    #endregion

    #region Helpers
        /// <summary>
        /// Returns the ids in selection order when each one is a DxTable, or null at the first one
        /// that is not; an empty input array gives an empty list rather than null.
        /// </summary>
        private ArrayList SelectedDxTableIds(ObjectId[] ids)
        {
            ArrayList list = new ArrayList();
            foreach(ObjectId id in ids)
            {
                if(DxTableWrapper.IsDxTable(id))
                {
                    list.Add(id);
                }
                else
                {
                    return null;
                }
            }
            return list;
        }

        /// <summary>
        /// Asks for the .dxex path, starting in the user's Documents folder. It returns null when
        /// the user cancels or an IOException is raised, and throws any other exception on to the
        /// caller.
        /// </summary>
        private string LaunchSaveDialog()
        {
            try
            {
                Autodesk.AutoCAD.Windows.SaveFileDialog.SaveFileDialogFlags flags =
                    Autodesk.AutoCAD.Windows.SaveFileDialog.SaveFileDialogFlags.SetFilenameForLegacyTable |
                    Autodesk.AutoCAD.Windows.SaveFileDialog.SaveFileDialogFlags.PromptOverwrite;

                string defaultPath =
                    System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments);
                if(!defaultPath.EndsWith("\\", StringComparison.Ordinal))
                {
                    defaultPath += "\\";
                }
                // PromptOverwrite makes the dialog confirm the replacement of an existing file, so
                // File.Open with FileMode.Create in UpgradeDxTable can truncate it without asking
                // again.
                Autodesk.AutoCAD.Windows.SaveFileDialog dlg = new Autodesk.AutoCAD.Windows.SaveFileDialog(
                    LocalResources.GetString("ConvertLegacyTable.SaveAs.Caption"),
                    defaultPath,
                    "dxex", "AcDxSaveDxDialog", flags);

                // Only Cancel yields null; any other result returns the chosen file name.
                if(dlg.ShowDialog() == DialogResult.Cancel)
                {
                    return null;
                }

                return dlg.Filename;
            }
            catch(IOException)
            {
                return null;
            }
            catch(System.Exception ex)
            {
                throw ex;
            }
        }

        /// <summary>
        /// Converts one legacy table in place. Order matters: the settings are saved to disk before
        /// the drawing is edited, so a failed save or a cancelled dialog returns with the table
        /// untouched, and ClearData runs only after the rebuilt table has been committed.
        /// </summary>
        private void UpgradeDxTable(DxTableWrapper dxTable)
        {
            if(null == dxTable)
            {
                return;
            }

            ObjectId tableId = dxTable.Table;
            // A null, invalid or erased table id leaves nothing to convert, and the method returns
            // before any undo boundary is written.
            if (tableId.IsNull || !tableId.IsValid ||
                tableId.IsEffectivelyErased || tableId.IsErased)
            {
                return;
            }
            
            DxExtractionSettings settings = null;

            // ExtractionManager.CurDoc supplies the document to lock; without one the method
            // returns, again before the undo boundary.
            Document doc = ExtractionManager.CurDoc();
            if (null == doc)
            {
                return;
            }

            // Make command undoable
            String commandName = LocalResources.GetString("UpgradeDxTable.CommandName");
            // The Control boundary opens an undo group that the Mark boundary in the finally block
            // closes, so a single undo reverts the whole upgrade; every return after this point
            // still reaches that finally.
            Autodesk.AutoCAD.Internal.Utils.WriteUndoBoundary(
                tableId.Database, Autodesk.AutoCAD.Internal.UndoBoundaryEnum.Control, commandName);

            // Lock the document
            DocumentLock lock_1 = doc.LockDocument();

            try
            {
            // The document lock is held over both the file save and the table edit, and is
            // released before the closing undo boundary is written.
            using (lock_1)
            {
                try
                {
                    // Turns the template stored with the legacy table back into extraction
                    // settings; a null result ends the upgrade with nothing changed.
                    settings = DxExtractionSettings.FromTemplate(dxTable.Template) as DxExtractionSettings;
                    if (null == settings)
                    {
                        return;
                    }

                    // Prompt for a dxex file name for the upgraded Data Extraction data link
                    string strDxExFile = LaunchSaveDialog();
                    // A null or empty path means the user cancelled or the dialog failed with an
                    // IOException.
                    if (null == strDxExFile || strDxExFile.Length == 0)
                    {
                        return;
                    }
                    // FileMode.Create truncates an existing file, which the save dialog has
                    // already confirmed; FileShare.Read still lets other readers open the file
                    // while it is written.
                    Stream stream = File.Open(strDxExFile, FileMode.Create, FileAccess.Write, FileShare.Read);
                    settings.Save(stream);
                    stream.Close();
                }
                catch(System.Exception)
                {
                    // Any failure while reading the template, choosing the file or writing it ends
                    // the upgrade here, before the drawing is changed.
                    return;
                }

                try
                {
                    // Shows a busy cursor while the table is rebuilt.
                    Cursor.Current = Cursors.WaitCursor;
                    Database db = tableId.Database;
                    if ((null == db))
                    {
                        return;
                    }
                        
                    // Start a transaction
                    Transaction trans = db.TransactionManager.StartTransaction();

                    using (trans)
                    {
                        // Open the table for write
                        Table table = (Table)trans.GetObject(tableId, OpenMode.ForWrite);

                        // All edits below happen inside one transaction; if anything throws before
                        // Commit, the transaction is disposed without committing and the catch
                        // further down swallows the error, so the table stays as it was.
                        using (table)
                        {
                            // Row to insert contents into
                            int row = 0;

                            // Does the selected DxTable have a title row?
                            bool bTitleRow = false;
                            // Whether a title row is added depends on the table style, not on the
                            // extraction settings: a style whose title is not suppressed gets a
                            // title row inserted later.
                            TableStyle style = (TableStyle)trans.GetObject(table.TableStyle, OpenMode.ForRead);
                            bTitleRow = !style.IsTitleSuppressed;
                            if (null != style)
                            {
                                style.Dispose();
                            }

                            // remove all rows and columns except the first
                            double [] colWidths = new double[table.Columns.Count];
                            // Widths are captured before the columns are deleted, so they can be
                            // put back once the data link has refilled the table.
                            for (int index=0; index < colWidths.Length; ++index)
                            {
                                colWidths[index] = table.Columns[index].Width;
                            }
                            if (table.Columns.Count > 1)
                            {
                                // Only row 0 and column 0 remain, leaving a single cell to carry
                                // the data link; for example a table with 4 rows and 3 columns
                                // loses columns 1 to 2 and rows 1 to 3.
                                table.DeleteColumns(1, table.Columns.Count-1);
                            }
                            if (table.Rows.Count > 1)
                            {
                                table.DeleteRows(1, table.Rows.Count-1);
                            }

                            // clear any overrides
                            table.Cells.ClearStyleOverrides();
                            // The remaining cell is emptied so that its old text does not mix with
                            // the linked data.
                            table.Cells[0, 0].Contents.Clear();

                            // add the data link
                            DataLinkManager dlmanager = db.DataLinkManager;

                            DataLink dataLink = new DataLink();

                            // The adapter id names the data extraction adapter, and the connection
                            // string gives it the settings file to read.
                            dataLink.DataAdapterId = "Autodesk.AutoCAD.DataExtraction.DxDataLinkAdapter";
                            dataLink.DataLinkOption = DataLinkOption.Anonymous;
                            dataLink.ConnectionString = settings.Filename;

                            ObjectId dataLinkId = new ObjectId();
                            FileInfo dxExFileInfo = new FileInfo(settings.Filename);
                            // The extension is stripped only for the tooltip; the link name keeps
                            // the full file name, so parts.dxex gives a name ending in parts.dxex
                            // and a tooltip built from parts.
                            string dxFileName = Path.ChangeExtension(dxExFileInfo.Name, null);
                            dataLink.Name = LocalResources.GetString("WizardTitlePrefix") + dxExFileInfo.Name;
                            dataLink.ToolTip = string.Format(LocalResources.GetString("DataLink.Tooltip.FormatString"), dxFileName);
                            dataLink.UpdateOption = (int)UpdateOption.SkipFormat;
                            int suffix = 0;
                            // Makes the link name unique in the drawing: if prefix plus parts.dxex
                            // already exists, it tries prefix plus "parts.dxex (1)", then "(2)",
                            // and so on until GetDataLink returns ObjectId.Null.
                            while (ObjectId.Null != dlmanager.GetDataLink(dataLink.Name))
                            {
                                dataLink.Name = string.Format("{0}{1} ({2})", LocalResources.GetString("WizardTitlePrefix"), dxExFileInfo.Name, ++suffix);
                            }
                            // A suffix added to the name is mirrored on the tooltip, so the two
                            // stay matched.
                            if (0 != suffix)
                            {
                                dataLink.ToolTip += string.Format(" ({0})", suffix);
                            }
                            // Only the returned id is used from here on; the local DataLink object
                            // is disposed straight after it is added.
                            dataLinkId = dlmanager.AddDataLink(dataLink);
                            dataLink.Dispose();

                            // row is still 0, the single cell left. The styling steps below run up
                            // to table.Rows.Count, so they act on whatever rows the table holds
                            // after the link is attached.
                            table.Cells[row, 0].DataLink = dataLinkId;

                            // set style of header row (if it should be applied)
                            int firstDataRow = 0;
                            // When property names serve as column headers, the first row is the
                            // header, so data styling starts one row lower.
                            if (settings.OutputSettings.UsePropertyNameAsColumnHeader)
                            {
                                table.Rows[row].Style = settings.OutputSettings.HeaderCellStyle;
                                firstDataRow = 1;
                            }

                            // set style of data rows (if it should be applied)
                            for (int dataRow = row+firstDataRow; dataRow < table.Rows.Count; ++dataRow)
                            {
                                table.Rows[dataRow].Style = settings.OutputSettings.DataCellStyle;
                            }

                            // add a title row (if it should be applied
                            if (bTitleRow)
                            {
                                // The title row is inserted at row 0, pushing the header and data
                                // rows down by one; its 0.01 height is a minimum that the
                                // recompute at the end adjusts.
                                table.InsertRows(row, 0.01, 1);
                                // Merges every column of the new row into one cell that holds the
                                // title text.
                                table.MergeCells(CellRange.Create(null, row, 0, row, table.Columns.Count-1));

                                table.Rows[row].Style = settings.OutputSettings.TitleCellStyle;
                                table.Cells[row, 0].TextString = settings.OutputSettings.TableTitle;
                            }

                            // Copy the column widths from the original table.
                            int count = Math.Min(table.Columns.Count, colWidths.Length);
                            // Restores only as many widths as both the old and the new table have
                            // columns; for example an old 5-column table linked to 3 columns gets
                            // back its first 3 widths.
                            for (int index=0; index < count; ++index)
                            {
                                table.Columns[index].Width = colWidths[index];
                            }

                            // Recompute the table to fit the data.
                            table.SetRowHeight(.01);
                            table.RecomputeTableBlock(true);
                            table.GenerateLayout();
                        }
                        // Commit is reached only after every edit above has succeeded; the legacy
                        // data is cleared only after it.
                        trans.Commit();
                    }

                    // clear the data out of the legacy table
                    dxTable.ClearData();

                    // update anything that needs updating
                    DxNotificationManager.GetNotificationManager().AddDocument(ExtractionManager.CurDoc());
                }
                catch(System.Exception)
                {
                    // do nothing
                }
            }
            }
            finally
            {
                // End undoable operation
                Autodesk.AutoCAD.Internal.Utils.WriteUndoBoundary(
                    tableId.Database, Autodesk.AutoCAD.Internal.UndoBoundaryEnum.Mark, commandName);
            }
        }
    #endregion
    }
}

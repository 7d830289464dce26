/*
 * Registers the data extraction commands and runs the wizard against the current drawing or an
 * existing extraction file. EATTEXT and -EATTEXT forward to the DATAEXTRACTION and -DATAEXTRACTION
 * handlers. The GUI path builds a WizardManager, adds a chain of panels, runs it and calls Finish
 * only when the run completes. EditDataExtraction starts from a single pre-selected extraction
 * table. It follows the data link of the sub-selected cell to its settings file, reopens the
 * wizard at the source panel, and on completion writes the new style and data back into the table.
 * Every entry point swallows exceptions, so failures end the command silently.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DataExtraction;
using AcApp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    public class Commands
    {
        /// <summary>
        /// Win32 shlwapi call, used below to decide whether a table's link path must be anchored to
        /// the drawing's folder.
        /// </summary>
        [DllImport("shlwapi.dll", EntryPoint = "PathIsRelative", CharSet = CharSet.Auto)]
        public static extern bool PathIsRelative(string pszPath);
        #region 'EATTEXT' Commands
        /// <summary>
        /// The legacy command name is mapped onto the current GUI handler, and NoBlockEditor keeps
        /// it out of the block editor.
        /// </summary>
        [CommandMethod("AttributeExtractionCommands", "EATTEXT", "EATTEXT",
                      CommandFlags.NoBlockEditor, "DATAEXTRACTION")]
        public void LegacyRedirectGUI()
        {
            // Calls the static GUI handler, so EATTEXT and DATAEXTRACTION behave identically.
            DoDataExtraction();
        }

        /// <summary>
        /// Command that redirects the Extraction command to the command line
        /// </summary>
        [CommandMethod("AttributeExtractionCommands", "-EATTEXT", "-EATTEXT",
                      CommandFlags.NoBlockEditor, "DATAEXTRACTION")]
        public void LegacyRedirectCLI()
        {
            // The command-line form goes through the same prompt-driven flow as -DATAEXTRACTION.
            DoDxCommandLineExtraction();
        }
        #endregion

        /// <summary>
        /// This is the startup function for the Data Extraction Wizard GUI
        /// </summary>
        [CommandMethod("AttributeExtractionCommands", "DATAEXTRACTION", "DATAEXTRACTION",
                      CommandFlags.NoBlockEditor, "DATAEXTRACTION")]
        public static void DoDataExtraction()
        {
            // Any exception is caught and discarded, so an error simply ends the command with no
            // message.
            try
            {
                // The using block disposes the manager on every exit, including the early return
                // when the save check fails.
                using (WizardManager wizardManager = new WizardManager())
                {                
                    // A false result stops the command before any dialog or panel is built.
                    if (!wizardManager.SaveCurrentDwgBeforeExtract())
                        return;
                    
                    wizardManager.SetDialog(new WizardBase());

                    //
                    //Create Panels
                    //
                    string title      = LocalResources.GetString("BeginPanel.Title"),
                           sourceTitle = LocalResources.GetString("DefineSourcePanel.Title"),
                           objectTitle = LocalResources.GetString("SelectObjectPanel.Title"),
                           propertyTitle = LocalResources.GetString("SelectPropertyPanel.Title"),
                           refineTitle = LocalResources.GetString("RefineDataPanel.Title"),
                           outputTitle = LocalResources.GetString("ChooseOutputPanel.Title"),
                           tableTitle = LocalResources.GetString("TableStylePanel.Title"),
                           finishTitle = LocalResources.GetString("FinishPanel.Title");

                    // Each panel receives its own title plus the titles of its neighbours in the
                    // sequence, chaining the eight panels. BeginPanel has null on one side,
                    // FinishPanel has null on the other, and FinishPanel is the only one given
                    // true as the last argument.
                    wizardManager.AddPanel(new BeginPanel(wizardManager, title, null, sourceTitle, false));
                    wizardManager.AddPanel(new DefineSourcePanel(wizardManager, sourceTitle, title, objectTitle, false));
                    wizardManager.AddPanel(new SelectObjectPanel(wizardManager, objectTitle, sourceTitle, propertyTitle, false));
                    wizardManager.AddPanel(new SelectPropertyPanel(wizardManager, propertyTitle, objectTitle, refineTitle, false));
                    wizardManager.AddPanel(new RefineDataPanel(wizardManager, refineTitle, propertyTitle, outputTitle, false));
                    wizardManager.AddPanel(new ChooseOutputPanel(wizardManager, outputTitle, refineTitle, tableTitle, false));
                    wizardManager.AddPanel(new TableStylePanel(wizardManager,  tableTitle, outputTitle, finishTitle, false));
                    wizardManager.AddPanel(new FinishPanel(wizardManager, finishTitle, tableTitle, null, true));

                    //
                    //Running
                    //
                    wizardManager.RunWizard();

                    //
                    //Finish
                    //
                    if (wizardManager.Complete)
                    {
                        // Runs only when the wizard reports Complete, so a cancelled run leaves
                        // the drawing untouched. The command-line flow passes true here instead.
                        wizardManager.DataExtractionManager.Finish(false);
                    }
                }
            }
            catch(System.Exception)
            {
            }
        }
        /// <summary>
        /// Returns true only when the wizard completed and the selected table was updated. Every
        /// guard failure, cancellation or exception returns false. This method carries no command
        /// attribute, so it checks BLOCKEDITOR itself instead of relying on NoBlockEditor.
        /// </summary>
        public static bool EditDataExtraction()
        {
            try
            {
                // A nonzero BLOCKEDITOR system variable means the block editor is open, and
                // editing is refused there.
                if (Convert.ToBoolean(AcApp.GetSystemVariable("BLOCKEDITOR")))
                    return false;

                ObjectId xDataTable;
                Editor ed = AcApp.DocumentManager.MdiActiveDocument.Editor;

                // SelectImplied reads the existing pickfirst selection without prompting, so
                // nothing happens unless something is already selected.
                PromptSelectionResult res = ed.SelectImplied();
                if (res.Status != PromptStatus.OK)
                    return false;
                ObjectId[] ids = res.Value.GetObjectIds();
                // Exactly one selected object is required, and it must be recognised as an
                // extraction table.
                if ((ids.Length != 1) || (!DxTableWrapper2.IsDxTable(ids[0])))
                {
                    return false;
                }
                xDataTable = ids[0];
                int nRow;
                int nCol;
                ObjectId dataLink;
                string connectionString = "";
                // The first pass only reads the table, layer and link, so it uses a read-only
                // transaction. Writes happen later in a separate transaction.
                Database db = ExtractionManager.CurDb();
                using (ReadOnlyTransaction tr = new ReadOnlyTransaction(db))
                {
                    using (Table xDataTable2 = (Table)tr.GetObject(xDataTable))
                    {
                        //
                        // Don't call GetSelection unless necessary.  It causes a repaint
                        //
                        if (!xDataTable2.HasSubSelection)
                            return false;
                        using (LayerTableRecord layer = (LayerTableRecord)tr.GetObject(xDataTable2.LayerId))
                        {
                            // A table on a locked layer cannot be updated later, so editing stops
                            // here with a message.
                            if (layer.IsLocked)
                            {
                                ed.WriteMessage(LocalResources.GetString("IDS_LOCKED_LAYER_PROMPT_SINGLE"), 1);
                                return false;
                            }
                        }
                        // Only the top-left cell of the sub-selection is used. For example, a
                        // selection over rows 2–5 and columns 1–3 gives cell [2,1]. nRow and nCol
                        // are kept for the UpdateDataLink call at the end.
                        CellRange range = xDataTable2.SubSelection;
                        nRow = range.TopRow;
                        nCol = range.LeftColumn;
                        //
                        //  Get the filename
                        //
                        dataLink = xDataTable2.Cells[nRow, nCol].DataLink;
                        // A missing or erased link gives no file to edit, so the method stops.
                        if (dataLink.IsNull || dataLink.IsErased || dataLink.IsEffectivelyErased)
                            return false;

                        //
                        //  Get the connection string
                        //
                        using (DataLink link = (DataLink)tr.GetObject(dataLink))
                        {
                            // From here on the connection string is treated as the path of the
                            // extraction settings file.
                            connectionString = link.ConnectionString;
                            if (connectionString == null || connectionString.Length == 0)
                                return false;
                        }
                    }
                }
                // A relative link is resolved against the drawing's directory. For example,
                // "data.dxex" for a drawing in C:\Proj becomes C:\Proj\data.dxex.
                if (PathIsRelative(connectionString))
                    connectionString = Path.Combine(Path.GetDirectoryName(DxUtil.GetDatabaseFilename(db)), connectionString);

                // The settings file must exist on disk before the wizard is opened.
                FileInfo fi = new FileInfo(connectionString);
                if (!fi.Exists)
                    return false;

                // Records that the target was switched from .dxe to .dxex, so the table's link can
                // be renamed to match after the run.
                bool dxWasCopied = false;
                using (WizardManager wizardManager = new WizardManager())
                {
                    wizardManager.SetDialog(new WizardBase());

                    //Load the file into the extraction settings

                    ExtractionManager manager = wizardManager.DataExtractionManager;

                    // A null result means the file could not be read as extraction settings.
                    manager.ExtractionSettings = manager.LoadDxFile(connectionString);
                    if (manager.ExtractionSettings == null)
                    {
                        ed.WriteMessage(LocalResources.GetString("TemplateBad"));
                        return false;
                    }
                    // catch I/O exceptions that occur when file in use or read-only file
                    try
                    {
                        // make sure we are saving to dxex
                        if (Path.GetExtension(connectionString).Equals(".dxe", StringComparison.OrdinalIgnoreCase))
                        {
                            // The older format is saved under the same name with the new
                            // extension. For example, parts.dxe becomes parts.dxex, and the
                            // original file is not overwritten.
                            connectionString = Path.ChangeExtension(connectionString, ".dxex");
                            dxWasCopied = true;
                        }

                        // Opening the stream now surfaces locked or read-only files before the
                        // wizard appears.
                        manager.OpenStream(connectionString);
                    }
                    catch (System.IO.IOException e)
                    {
                        // Each failure path closes the stream before returning, so no handle is
                        // left on the file.
                        manager.CloseStream();
                        System.Windows.Forms.MessageBox.Show(String.Format(
                            LocalResources.GetString("DxFileInUse"),
                                e.Message),
                            LocalResources.GetString("DxFileInUseTitle"),
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Error);
                        return false;
                    }
                    catch (UnauthorizedAccessException e)
                    {
                        manager.CloseStream();
                        MessageBox.Show(e.Message,
                            LocalResources.GetString("ExtractAlert"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return false;

                    }
                    catch (System.Exception)
                    {
                        manager.CloseStream();
                        return false;
                    }

                    // Tell the wizard manager that we are in edit mode, so that
                    // the workfile is loaded when opening a .dxe.
                    manager.WizardData.IsEditMode = true;
                    // Editing reuses the existing file, so no new settings file is created.
                    manager.WizardData.IsCreateDxeFile = false;
                    manager.WizardData.IsUsingTemplate = true;

                    // The settings are loaded first, so the BeginPanelData assignments that follow
                    // override whatever Load placed there.
                    manager.WizardData.Load(manager.ExtractionSettings);

                    // The file name and the edit-template name both point at the possibly renamed
                    // .dxex path.
                    manager.WizardData.BeginPanelData.DxFileName = connectionString;
                    manager.WizardData.BeginPanelData.CreateTemplateFileName = "";
                    manager.WizardData.BeginPanelData.EditTemplateFileName = connectionString;

                    // We don't compare drawing sets in order to detect whether 
                    // or not we are in "edit mode."  We explicitly set it to false.
                    manager.WizardData.BeginPanelData.IsUsingTemplate = false;
                    manager.WizardData.BeginPanelData.IsCreate = false;

                    //Set the Dirty bit, otherwise the panel will skip the processing and simply 
                    //display using the PanelData
                    manager.WizardData.BeginPanelData.Dirty = true;
                    // All panel data is marked dirty so every panel rebuilds from the loaded
                    // settings.
                    manager.WizardData.SourcePanelData.Dirty = true;
                    manager.WizardData.ObjectPanelData.Dirty = true;
                    manager.WizardData.PropertyPanelData.Dirty = true;
                    manager.WizardData.RefinePanelData.Dirty = true;
                    manager.WizardData.OutputPanelData.Dirty = true;
                    manager.WizardData.TStylePanelData.Dirty = true;


                    // No BeginPanel title is needed, because editing starts at the source panel.
                    string sourceTitle = LocalResources.GetString("DefineSourcePanel.Title"),
                           objectTitle = LocalResources.GetString("SelectObjectPanel.Title"),
                           propertyTitle = LocalResources.GetString("SelectPropertyPanel.Title"),
                           refineTitle = LocalResources.GetString("RefineDataPanel.Title"),
                           outputTitle = LocalResources.GetString("ChooseOutputPanel.Title"),
                           tableTitle = LocalResources.GetString("TableStylePanel.Title"),
                           finishTitle = LocalResources.GetString("FinishPanel.Title");

                    //
                    // When we're editing, just skip the starting BeginPanel
                    //
                    wizardManager.Panels.Clear();
                    // DefineSourcePanel is first here, so its previous title is null.
                    wizardManager.AddPanel(new DefineSourcePanel(wizardManager, sourceTitle, null, objectTitle, false));
                    wizardManager.AddPanel(new SelectObjectPanel(wizardManager, objectTitle, sourceTitle, propertyTitle, false));
                    wizardManager.AddPanel(new SelectPropertyPanel(wizardManager, propertyTitle, objectTitle, refineTitle, false));
                    wizardManager.AddPanel(new RefineDataPanel(wizardManager, refineTitle, propertyTitle, outputTitle, false));
                    // Here the output panel names the finish panel as its next, and FinishPanel
                    // names the output panel as its previous, while TableStylePanel is still added
                    // between them.
                    wizardManager.AddPanel(new ChooseOutputPanel(wizardManager, outputTitle, refineTitle, finishTitle, false));
                    wizardManager.AddPanel(new TableStylePanel(wizardManager, tableTitle, outputTitle, finishTitle, false));
                    wizardManager.AddPanel(new FinishPanel(wizardManager, finishTitle, outputTitle, null, true));

                    wizardManager.RunWizard();

                    if (wizardManager.Complete)
                    {

                        // The extraction is written before the table is touched, so the later
                        // UpdateDataLink reads the new results.
                        wizardManager.DataExtractionManager.Finish(false);

                        //
                        // The user just extracted, instead of re-updating 
                        // the entire table, we'll just update it
                        //
                        // Clear the selection, indicating that we're done editing
                        //
                        ed.GetSelection();

                        // A write transaction is used for the link and table changes. If it is
                        // disposed without Commit, AutoCAD aborts the changes.
                        using (Transaction trans = db.TransactionManager.StartTransaction())
                        {

                            if (dxWasCopied)
                            {

                                // update dataLink in original table
                                using (DataLink link = (DataLink)trans.GetObject(dataLink, OpenMode.ForWrite))
                                {
                                    // Applies the .dxe to .dxex rename to the link itself, so the
                                    // table follows the file that was actually saved.
                                    link.ConnectionString = Path.ChangeExtension(link.ConnectionString, ".dxex");
                                }
                            }



                            // update the table source
                            using (Table xDataTable2 = (Table)trans.GetObject(xDataTable, OpenMode.ForWrite))
                            {
                                // The style is assigned only when it differs from the one chosen
                                // in the wizard.
                                if (xDataTable2.TableStyle != manager.ExtractionSettings.OutputSettings.TableStyleId)
                                {
                                    xDataTable2.TableStyle = manager.ExtractionSettings.OutputSettings.TableStyleId;
                                }

                                // Pulls the refreshed source data into the table through the same
                                // cell's link.
                                xDataTable2.Cells[nRow, nCol].UpdateDataLink(UpdateDirection.SourceToData, UpdateOption.None);

                                // Commit happens inside the table's using block, after both the
                                // link and table updates.
                                trans.Commit();
                            }
                        }


                        return true;
                    }
                }
            }
            catch (System.Exception)
            {
            }
            // Reached when the wizard was not completed or an exception was swallowed.
            return false;
        }
        /// <summary>
        /// Command prompt driven Data Extraction Wizard
        /// </summary>
        [CommandMethod("AttributeExtractionCommands", "-DATAEXTRACTION", "-DATAEXTRACTION",
                      CommandFlags.NoBlockEditor, "DATAEXTRACTION")]
        public void DoDxCommandLineExtraction()
        {
            // A fresh DXCommandLine is created per invocation, so no extraction state carries over
            // between commands.
            try
            {
                DXCommandLine dxCmdLine = new DXCommandLine();
                dxCmdLine.DoDxUiAndExtract();
            }
            catch (System.Exception)
            {
            }
        }
    }
}

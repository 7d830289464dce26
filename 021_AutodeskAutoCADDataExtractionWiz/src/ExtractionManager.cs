/*
 * Sits between the wizard pages and the data extraction engine: it keeps the user's choices in
 * WizardData and drives the extractor held by the extraction settings. PopulateTypeTable runs type
 * discovery and fills the object table. PopulatePropertyTable and PopulateReportTable then read
 * the extractor's DiscoveredTypesAndProperties, so they depend on discovery having run first.
 * PopulateReportTable extracts the data and seeds the refine report. Finish builds the output
 * table, exports it to a file and, when asked, calls PlaceTable to link it into the drawing. The
 * progress meter and the non-uniform block counter are shared between the populate methods and
 * ExtractionProgressHandler, which the extractor calls back during a run.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using AcApplication = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using DataTable = System.Data.DataTable;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// Middle man between UI and DX
    /// Hold all the user input in WizardData
    /// Hold extraction settings
    /// </summary>
    public class ExtractionManager : IDisposable
    {
        /// <summary>
        /// All user input from the wizard pages; the setter lets callers swap in a whole new
        /// instance, and every populate method reads and writes through it.
        /// </summary>
        WizardData mWizardData;
        /// <summary>
        /// Its DrawingDataExtractor does the discovery and extraction, and its Filename becomes the
        /// connection string of the data link that PlaceTable attaches.
        /// </summary>
        Autodesk.AutoCAD.DataExtraction.IDxExtractionSettings mExtractionSettings;
        /// <summary>
        /// Starts as an empty string; nothing in this class reads it apart from the property.
        /// </summary>
        string mDxTemplateName;

        /// <summary>
        /// A new meter is created before each dialog-mode discovery or extraction and is disposed
        /// in that call's finally block; ExtractionProgressHandler uses it without a null check, so
        /// a meter must exist whenever the subscribed progress events fire.
        /// </summary>
        DxProgressMeter m_progressMeter;

        #region Declarations related to outputting data

        /// <summary>
        /// Write stream owned by this manager: OpenStream creates it, and CloseStream or Dispose
        /// closes it and sets it back to null.
        /// </summary>
        System.IO.Stream m_stream;

        /// <summary>
        /// Number of progress events flagged as non-uniform blocks during one extraction;
        /// PopulateReportTable resets it to zero, and any positive count after the run produces a
        /// warning.
        /// </summary>
        int m_nNonUniformBlockCount;
        /// <summary>
        /// Compared against columns times rows of the output data, e.g. 41 columns by 50 rows gives
        /// 2050 cells, which exceeds 2000 and triggers the large-table confirmation.
        /// </summary>
        const int m_nTableCellThreshold = 2000;
        /// <summary>
        /// Closes the stream if it is still open.
        /// </summary>
        public void Dispose()
        {
            // Setting the field to null after closing makes a second Dispose call, or a later
            // CloseStream, do nothing.
            if (m_stream != null)
            {
                m_stream.Close();
                m_stream = null;
            }
        }
        #endregion


        #region Constructors
        /// <summary>
        /// Constructor
        /// </summary>
        public ExtractionManager()
        {
            // create default WizardData
            this.mWizardData = new WizardData();
            // A fresh settings object, so the extractor and Filename exist even before a template
            // is loaded.
            this.mExtractionSettings = new DataExtraction.DxExtractionSettings();
            this.mDxTemplateName = "";

            // Starts at zero; PopulateReportTable resets it again before each extraction anyway.
            m_nNonUniformBlockCount = 0;
        }

        #endregion

        #region Public Properties

        // Public Properties
        public Autodesk.AutoCAD.DataExtraction.IDxExtractionSettings ExtractionSettings
        {
            // Replacing the settings also replaces the extractor that later populate calls use,
            // along with its discovered types.
            set { mExtractionSettings = value; }
            get { return mExtractionSettings; }
        }

        public WizardData WizardData
        {
            set { mWizardData = value; }
            get { return mWizardData; }
        }

        public string DxTemplateName
        {
            set { mDxTemplateName = value; }
            get { return mDxTemplateName; }
        }

		WizardManager mParentWizard;
		/// <summary>
		/// In dialog mode the populate methods cast this wizard's WizardBase to Form to disable it
		/// and to parent the progress meter, so it must be set before those calls.
		/// </summary>
		public WizardManager ParentWizard
		{
			set { mParentWizard = value; }
			get { return mParentWizard; }
		}

        /// <summary>
        /// Null whenever no stream is open.
        /// </summary>
        public System.IO.Stream Stream
        {
            get { return m_stream; }
        }
        #endregion

        #region Public methods
        /// <summary>
        /// Create and place a dx table based on user selection
        /// </summary>
        protected void PlaceTable(bool bCmdLine)
        {
            // Builds the table in four stages: any template rows above the data, one row bound to
            // the data link, an optional title, and the template's total rows. It then lets the
            // user drag the table into place. Returning early at any prompt leaves the drawing
            // unchanged.
            Editor ed = AcApplication.DocumentManager.MdiActiveDocument.Editor;
            DataTable dt = mWizardData.AcDbTable;
            // Finish creates AcDbTable before calling here, so a null table means the method was
            // reached out of order.
            if (dt == null)
            {
                throw new System.NullReferenceException("Null DataTable");
            }
            Database db = CurDb();
            if (db == null)
                throw new Autodesk.AutoCAD.Runtime.Exception(Autodesk.AutoCAD.Runtime.ErrorStatus.NoDocument);

            // The threshold counts the source DataTable's cells, not the rows the drawing table
            // will get from its template.
            if ( dt.Columns.Count * dt.Rows.Count > m_nTableCellThreshold )
			{
                string msg = String.Format(LocalResources.GetString("Warning.LargeTable"), m_nTableCellThreshold);

                // On the command line the prompt offers Yes/No keywords with Yes as the default; a
                // cancelled prompt or any answer other than Yes returns without placing anything.
                if (bCmdLine)
                {
                    msg += LocalResources.GetString("IDS_YESNO_KEYWORDS_PROMPT");
                    PromptKeywordOptions promptKeywordOptions = new PromptKeywordOptions(msg, "Yes No");
                    promptKeywordOptions.Keywords.Default = "Yes";
                    PromptResult pr = ed.GetKeywords(promptKeywordOptions);
                    if (pr.Status != PromptStatus.OK)
                    {
                        return;
                    }
                    if (pr.StringResult != "Yes")
                    {
                        return;
                    }
                }
				else
				{
                    // In dialog mode any button other than Yes abandons placement.
                    DialogResult rc = MessageBox.Show(msg, HostApplicationServices.Current.Product, MessageBoxButtons.YesNo);
                    if ( rc != DialogResult.Yes )
                    	return;
                }
            }

            // The wait cursor covers the template copy, the link lookup and the column-width
            // computation that come before the jig.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;
            System.Windows.Forms.Cursor.Show();
            
            try
            {                
                // nHeaderRows ends up as the number of template rows copied above the data-link
                // row. bTableTitle says whether a generated title row is still needed.
                // bHasTotalRow says whether total rows are appended at the end.
                int nHeaderRows=0;
                bool bTableTitle = false;
                bool bHasTotalRow = false;
                // The style is set before any rows are sized or copied, so later row styles
                // resolve against this table style.
                Table dxTable = new Table();
                dxTable.TableStyle = mWizardData.TStylePanelData.OutputSettings.TableStyleId;
                int nTemplateColumn = 0;

                // We're creating a table from a template here -- so add custom title/header/
                // total rows to the table from the template, and make the table look the way
                // the template says it should look.
                
                // If the table style has any non-standard rows, add them first, before we do 
                // anything else.
                //
                using (DataExtraction.ReadOnlyTransaction ts = new DataExtraction.ReadOnlyTransaction(db))
                {
                    // A read-only transaction is enough here because only the style and its
                    // template are read; the new table is not in the database yet.
                    using (TableStyle tableStyle = (TableStyle)ts.GetObject(mWizardData.TStylePanelData.OutputSettings.TableStyleId))
                    {
                        // The title follows the style's suppression flag, but it is cleared again
                        // below if template rows are copied, because those rows replace the
                        // generated title.
                        bTableTitle = !tableStyle.IsTitleSuppressed;
                                                
                        // If the table style includes non-standard rows (above the header row),
                        // Write those rows into the table as non-standard rows in the table 
                        
                        // Get the template for this table style.
                        if(tableStyle.Template.IsValid && !mWizardData.TStylePanelData.OutputSettings.ManuallySetupTable )
                        {
                            using (TableTemplate tableTemplate = (TableTemplate)ts.GetObject(tableStyle.Template))
                            {
                                int j = 0;
                                bool bFoundHeaderRow = false;
                                // Reads each row's row-level style (column -1) and stops at the
                                // first row whose style is of the Data class. For a template of
                                // title, header, data and total rows with row 2 as the first Data
                                // row, j becomes 2. Rows with an empty style never end the scan.
                                for (int i = 0; i < tableTemplate.NumberOfRows; i++)
                                {
                                    string cellStyle = tableTemplate.GetCellStyle(i, -1);

                                    // The first row with a "Data" cell class ends the non-standard rows
                                    if ( 
                                          cellStyle != null && 
                                          cellStyle.Length != 0 && 
                                          tableStyle.CellClass( cellStyle ) == CellClass.Data )
                                    {
                                        j = i;
                                        bFoundHeaderRow = true;
                                        break;
                                    }                                   
                                }
                                // With no Data row at all, every template row counts as a top row.
                                if (!bFoundHeaderRow)
                                {
                                    j = tableTemplate.NumberOfRows;
                                }
                                else
                                {
	                                // Test last row for total row
	                                string cellStyleLastRow = tableTemplate.GetCellStyle(tableTemplate.NumberOfRows - 1, -1);
	                                // The total-row test runs only when a Data row was found, and
	                                // it looks only at the last template row.
	                                if ( cellStyleLastRow != null && cellStyleLastRow.Length > 0 && tableStyle.CellClass( cellStyleLastRow ) == CellClass.Label )
	                                {
	                                	bHasTotalRow = true;
	                                }
                                }
                                nHeaderRows = j;
                                // j copied rows plus one row for the data link, e.g. j = 2 gives 3
                                // rows with as many columns as the template.
                                dxTable.SetSize(j+1, (tableTemplate).NumberOfColumns);

                                // When j is 0 nothing is copied, nTemplateColumn stays 0, and
                                // every column is later auto-sized.
                                if (j > 0)
                                {
                                    // Copy the portion of the template with the custom title/header/footer
                                    // rows into our new table.
                                    dxTable.CopyFrom( tableTemplate, 
                                                        TableCopyOptions.FillTarget | TableCopyOptions.RowHeight | TableCopyOptions.ColumnWidth,
                                                        CellRange.Create(null, 0, 0, j - 1, tableTemplate.NumberOfColumns - 1),
                                                        CellRange.Create(null, 0, 0, j - 1, tableTemplate.NumberOfColumns - 1));
                                    // Columns with an index below this count keep the widths
                                    // copied from the template.
                                    nTemplateColumn = dxTable.Columns.Count;
                                    bTableTitle = false;
                                }
                            }
                        }
                    }
                }

                // From here on the database is changed (data link and table), so a write
                // transaction is used and it is aborted if placement is cancelled.
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    ObjectId linkId = ObjectId.Null;

                    Autodesk.AutoCAD.DatabaseServices.DataLinkManager linkMgr = db.DataLinkManager;
                    int nCount = linkMgr.DataLinkCount;
                    // Reuses an existing link only if it uses the data-extraction adapter and its
                    // connection string equals the settings file name, compared ordinally and
                    // ignoring case.
                    for (int i = 0; i < nCount; ++i)
                    {
                        using ( Autodesk.AutoCAD.DatabaseServices.DataLink link = (Autodesk.AutoCAD.DatabaseServices.DataLink)tr.GetObject(linkMgr.GetDataLink()[i], OpenMode.ForRead) )
                        {
                            if (link == null)
                                continue;

                            if (link.DataAdapterId != "Autodesk.AutoCAD.DataExtraction.DxDataLinkAdapter")
                                continue;

                            if (System.String.Compare(link.ConnectionString, mExtractionSettings.Filename, System.StringComparison.OrdinalIgnoreCase) != 0)
                                continue;
                            linkId = link.ObjectId;
                            break;
                        }
                    }

                    // With no matching link, a new anonymous link is created whose connection
                    // string is the settings file name.
                    if ( linkId == ObjectId.Null )
                    {
                        DataLink link = new DataLink();
                        link.DataAdapterId = "Autodesk.AutoCAD.DataExtraction.DxDataLinkAdapter";
                        link.DataLinkOption = Autodesk.AutoCAD.DatabaseServices.DataLinkOption.Anonymous;
                        link.ConnectionString = mExtractionSettings.Filename;
                        
                        FileInfo fileInfo = new FileInfo(mExtractionSettings.Filename);
                        // Strips the extension from the file name, e.g. "parts.dxe" becomes
                        // "parts", for use in the tooltip.
                        string name = fileInfo.Name.Substring(0, fileInfo.Name.Length - fileInfo.Extension.Length);

                        link.Name = LocalResources.GetString("WizardTitlePrefix") + fileInfo.Name;
                        link.ToolTip = String.Format(LocalResources.GetString("DataLink.Tooltip.FormatString"), name);
                        link.UpdateOption = (int)Autodesk.AutoCAD.DatabaseServices.UpdateOption.SkipFormat;
                        int underscore = 0;
                        // Make sure the link name is unique
                        while (linkMgr.GetDataLink( link.Name ) != ObjectId.Null)
                        {
                            link.Name = String.Format("{0}{1} ({2})", LocalResources.GetString("WizardTitlePrefix"), fileInfo.Name, ++underscore);
                        }
                        if (underscore != 0)
                        {
                            link.ToolTip += String.Format(" ({0})", underscore);
                        }
                    
                        // The manager returns the id that the table cell will be bound to; the
                        // local link object is disposed right after adding it.
                        linkId = linkMgr.AddDataLink( link );
                        link.Dispose();
                    }

                    // Create a table within the source area.
                    string sStyle = Autodesk.AutoCAD.Runtime.Utilities.GetReservedString(Autodesk.AutoCAD.DatabaseServices.ReservedStringEnumType.DataLinkCell, false);
                    // The single row after the copied template rows gets the reserved data-link
                    // cell style, and its first cell is bound to the link so the extracted data
                    // comes in through that link.
                    dxTable.Rows[nHeaderRows].Style = sStyle;
                    dxTable.Cells[nHeaderRows, 0].DataLink = linkId;

                    // Rows from the link row down start at a height of 0.01 instead of the style
                    // default.
                    for (int row = nHeaderRows; row < dxTable.Rows.Count; row++)
                    {
                        dxTable.Rows[row].Height = 0.01;
                    }

                    // Now that we've got the custom rows in the table, auto-size the columns to fit the data
                    double[] dWidths = TableBuilder.ComputeColumnWidths(new TableInfo(mWizardData.TStylePanelData.OutputSettings.TableStyleId, dt, mWizardData.TStylePanelData.OutputSettings.TableTitle) { HasTitleRow = bTableTitle });

                    // dWidths comes from the source DataTable and the title setting. Columns
                    // copied from a template (index below nTemplateColumn) keep their widths; all
                    // others take the computed width.
                    for (int j = 0; j < dWidths.Length; j++)
                    {
                        // Do not resize column if template is specified
                        if (j >= nTemplateColumn)
                        {
                            dxTable.Columns[j].Width = dWidths[j];
                        }
                    }

                    // Write the data
                    int nHeaderRowNum = 0;
                    // With property names as headers, the link row gets the header style and data
                    // styling starts one row lower; otherwise every row from the link row down
                    // gets the data style.
                    if (mWizardData.TStylePanelData.OutputSettings.UsePropertyNameAsColumnHeader)
                    {
                        dxTable.Rows[nHeaderRows].Style = mWizardData.TStylePanelData.OutputSettings.HeaderCellStyle;
                        nHeaderRowNum = 1;
                    }
                    for (int row = nHeaderRows + nHeaderRowNum; row < dxTable.Rows.Count; row++)
                    {
                        dxTable.Rows[row].Style = mWizardData.TStylePanelData.OutputSettings.DataCellStyle;
                    }
                    
                    // The generated title is inserted above the link row and merged across all
                    // columns. This happens only when the style shows a title and no template rows
                    // were copied.
                    if (bTableTitle)
                    {
                        dxTable.InsertRows(nHeaderRows, 0.01, 1);
                        dxTable.MergeCells(CellRange.Create(null, nHeaderRows, 0, nHeaderRows, dxTable.Columns.Count - 1));
                        dxTable.Rows[nHeaderRows].Style = mWizardData.TStylePanelData.OutputSettings.TitleCellStyle;
                        dxTable.Cells[nHeaderRows, 0].TextString = mWizardData.TStylePanelData.OutputSettings.TableTitle;
                    }

                    // Add any final non-standard rows -- load them from the stylesheet, 
                    // at the end of the table after we resize the columns so the values in 
                    // the final rows don't effect the col sizing.
                    //
                    if (bHasTotalRow)
                    {
                        // Total rows are added after the column widths were set so their contents
                        // do not affect the sizing; the style and template are read again in a
                        // fresh read-only transaction.
                        using (DataExtraction.ReadOnlyTransaction ts = new DataExtraction.ReadOnlyTransaction(db))
                        {
                            using (TableStyle tableStyle = (TableStyle)ts.GetObject(mWizardData.TStylePanelData.OutputSettings.TableStyleId))
                            {

                                // Get the template for this table style.
                                if (tableStyle.Template.IsValid && !mWizardData.TStylePanelData.OutputSettings.ManuallySetupTable)
                                {
                                    using (TableTemplate tableTemplate = (TableTemplate)ts.GetObject(tableStyle.Template))
                                    {
                                        // Starts at the last row index, so at least one row is
                                        // treated as a total row, which matches the earlier check
                                        // that the last row is a Label row.
                                        int nFooterRows = tableTemplate.NumberOfRows - 1;

                                        // Test from the bottom to the top for non-standard rows.
                                        for (int i = tableTemplate.NumberOfRows - 1; i >= 0; i--)
                                        {
                                            string cellStyle = tableTemplate.GetCellStyle(i, -1);

                                            if (cellStyle != null && cellStyle.Length != 0)
                                            {
                                                CellClass cellClass = tableStyle.CellClass(cellStyle);
                                                if ( cellClass == CellClass.Label )
                                                {
                                                    nFooterRows = i;
                                                }
                                                else
                                                {
                                                    break;
                                                }
                                            }
                                        }

                                        // In that example nTotalRow = 5 - 3 = 2 rows, appended
                                        // after the last existing row.
                                        int nTotalRow = tableTemplate.NumberOfRows - nFooterRows;
                                        if ( nTotalRow > 0 )
                                        {
                                            int nRowStart = dxTable.Rows.Count;
                                            dxTable.InsertRows(nRowStart, 0.01, nTotalRow);

                                            dxTable.CopyFrom( tableTemplate, 
                                                                TableCopyOptions.FillTarget | TableCopyOptions.RowHeight | TableCopyOptions.ColumnWidth,
                                                                CellRange.Create(null, nFooterRows, 0, tableTemplate.NumberOfRows - 1, tableTemplate.NumberOfColumns - 1),
                                                                CellRange.Create(null, nRowStart, 0, nRowStart + nTotalRow - 1, tableTemplate.NumberOfColumns - 1));

                                            // The first row of a template is usually a data row -- we need to explicitly set the heights of these Footer rows.
                                            for (int i = 0; i < nTotalRow; i++)
                                            {
                                                Row currow=dxTable.Rows[i+nRowStart];
                                                currow.Height = tableTemplate.GetRowHeight(i + nFooterRows);
                                                // The style is taken from column 0 of each template
                                                // row and applied to the whole new row.
                                                currow.Style = tableTemplate.GetCellStyle(i + nFooterRows,0);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // Recomputes the table block only after every row, style and merge is in
                    // place, so the height and width read below are final.
                    dxTable.RecomputeTableBlock(true);
                    
                    // Keep the original plane of the custom table -- so the orientation is drawn correctly
                    // For model space viewports, we need to use the norml of the UCS.
                    int nVP = int.Parse(AcApplication.GetSystemVariable("CVPORT").ToString());
                    // CVPORT 1 with TileMode off means the paper-space viewport is active, so the
                    // paper-space UCS axes are used; otherwise the model-space UCS axes are used.
                    Autodesk.AutoCAD.Geometry.Vector3d xDir, yDir;
                    if ( db.TileMode == false && nVP == 1 )
                    {
                        xDir = db.Pucsxdir;
                        yDir = db.Pucsydir;
                    }
                    else
                    {
                        xDir = db.Ucsxdir;
                        yDir = db.Ucsydir;
                    }

                    // The table normal is perpendicular to the chosen UCS plane, so the table lies
                    // in that plane.
                    dxTable.Normal = xDir.CrossProduct(yDir);
                    Table newTable = new Table();
                    newTable.TableStyle = dxTable.TableStyle;
                    newTable.SetSize(1,1);
                    newTable.Height = dxTable.Height;
                    newTable.Width = dxTable.Width;
                    newTable.GenerateLayout();

                    AcDxTableJig jig = new AcDxTableJig(newTable);
                    // If the user cancels the jig, the transaction is aborted and the new data
                    // link is rolled back with it.
                    if (jig.PlaceTable().Status != PromptStatus.OK)
                    {
                        tr.Abort();
                        return;
                    }

                    dxTable.Position = newTable.Position;
                    jig.Append(dxTable);
                    tr.Commit();

                    // The document is registered with the notification manager only after a
                    // successful commit.
                    DataExtraction.DxNotificationManager.GetNotificationManager().AddDocument(AcApplication.DocumentManager.MdiActiveDocument);
                }
            }
            catch (System.Exception ex)
            {
                throw (ex);
            }
        }
        #endregion
        #region Utility methods
        /// <summary>
        /// Get the current active document
        /// </summary>
        /// <returns></returns>
        static public Document CurDoc()
        {
            // MdiActiveDocument is null when no document is open, which CurDb turns into a null
            // database.
            return AcApplication.DocumentManager.MdiActiveDocument;
        }

        static public Database CurDb()
        {
            Document doc = CurDoc();
            if ( doc == null )
                return null;

            return doc.Database;
        }
        #endregion

        #region Selection Methods
        /// <summary>
        /// Entity selection
        /// </summary>
        /// <returns></returns>
        static public DatabaseServices.ObjectIdCollection SelectEntities()
        {
            return SelectEntities(null);
        }

        /// <summary>
        /// Prompts for a selection with duplicates disallowed, filtered when sFilter is given.
        /// Floating windows are turned off only while the prompt runs. Returns null when the prompt
        /// is cancelled or fails, and the selected ids otherwise.
        /// </summary>
        static public DatabaseServices.ObjectIdCollection SelectEntities(EditorInput.SelectionFilter sFilter)
        {
            Editor Ed = AcApplication.DocumentManager.MdiActiveDocument.Editor;
            PromptSelectionOptions psOptions = new PromptSelectionOptions();
            PromptSelectionResult psr = null;

            psOptions.AllowDuplicates = false;
            psOptions.SelectEverythingInAperture = false;

            try
            {
                Autodesk.AutoCAD.Internal.Utils.EnableFloatingWindows(false);

				psr = (sFilter != null) 
					? Ed.GetSelection(psOptions, sFilter)
					: Ed.GetSelection(psOptions);

                Autodesk.AutoCAD.Internal.Utils.EnableFloatingWindows(true);

                if ((null == psr) || (psr.Status != PromptStatus.OK))
                {
                    return null;
                }
                else
                {
                    return new DatabaseServices.ObjectIdCollection(psr.Value.GetObjectIds());
                }
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                throw (ex);
            }
            catch (System.Exception ex)
            {
                throw (ex);
            }
        }
        #endregion

        #region Wizard data processing methods

        /// <summary>
        /// Resolves each listed file and each folder's reference against the wizard's root
        /// directory. Every entry that resolves to an empty path is reported by its ToString text.
        /// Null wizard data gives an empty list.
        /// </summary>
        public static List<string> ValidateDxDrawingList( WizardData wizarddata )
        {
            List<string> badList = new List<string>();
            
            if (wizarddata == null)
            {
                return badList;
            }
            
            DataExtraction.IDxFileReference[] files = wizarddata.SourcePanelData.QueryDrawingList.Files;
            DataExtraction.IDxFolder[] folders = wizarddata.SourcePanelData.QueryDrawingList.Folders;

            string rootDir = wizarddata.GetRootDirectory();

            foreach (DataExtraction.IDxFileReference file in files)
            {
                if (file.Resolve(rootDir).Length == 0)
                {
                    badList.Add(file.ToString());
                }
            }

            foreach (DataExtraction.IDxFolder folder in folders)
            {
                DataExtraction.IDxFileReference folderref = folder.Folder;
                if (folderref.Resolve(rootDir).Length == 0)
                {
                    badList.Add(folderref.ToString());
                }
            }
            return badList;
        }

        public List<string> ValidateDxDrawingList()
        {
            return ValidateDxDrawingList(this.WizardData);
        }

        /// <summary>
        /// Based on the result of querydrawinlist and object entity selection
        /// construct types and table
        /// </summary>
        public bool PopulateTypeTable( bool commandLine )
        {
			try
			{
				// The extractor receives the drawing list, the selected objects and the extract
				// flags in both modes; only dialog mode adds a progress meter and disables the
				// wizard form.
				DataExtraction.IDxDrawingDataExtractor dde = mExtractionSettings.DrawingDataExtractor;
				if(!commandLine)
				{
					// Resolve extensions and paths. Make sure we have all files accessible
					dde.Settings.DrawingList = mWizardData.QueryDrawingList;
					dde.Settings.SelectedObjects = mWizardData.SelectedObjects;
					dde.Settings.ExtractFlags = mWizardData.SourcePanelData.ExtractFlags;

					// Removing before adding keeps a single subscription of this handler when the
					// method runs more than once.
					dde.OnProgress -= new DataExtraction.DxProgressHandler(ExtractionProgressHandler);
					dde.OnProgress += new DataExtraction.DxProgressHandler(ExtractionProgressHandler);

					// The meter must exist before discovery starts, because the handler subscribed
					// just above writes to it.
					m_progressMeter = ProgressMeterFactory.CreateLoadMeter();
					m_progressMeter.SetProgressPara(this.ParentWizard.WizardBase as Form, 0,0);
					(this.ParentWizard.WizardBase as Form).Enabled = false;
				}
				else
				{
					// Resolve extensions and paths. Make sure we have all files accessible
					dde.Settings.DrawingList = mWizardData.QueryDrawingList;
					dde.Settings.SelectedObjects = mWizardData.SelectedObjects;
					dde.Settings.ExtractFlags = mWizardData.SourcePanelData.ExtractFlags;
				}

				try
				{
					// A false result from discovery returns false; the finally block still
					// re-enables the form and disposes the meter first.
					if(!dde.DiscoverTypesAndProperties(mWizardData.GetRootDirectory()))
					{
						return false;
					}
				}
				catch (Autodesk.AutoCAD.Runtime.Exception ex)
				{
					throw (ex);
				}
				finally
				{
					if(!commandLine)
					{
						(this.ParentWizard.WizardBase as Form).Enabled = true;
						if(m_progressMeter!=null)
						{
							m_progressMeter.Hide();
							m_progressMeter.Dispose();
						}
					}				
				}

				// From the discoverTypeProperty, insert all type information into DataTable
				List <DataExtraction.IDxTypeDescriptor> discoveredTypeProperty = dde.DiscoveredTypesAndProperties;
				// The object table is rebuilt from scratch, with one row per discovered type.
				DataTable dt = mWizardData.ObjectPanelData.ObjectTable;
				dt.Clear();
				string blockTypeName = LocalResources.GetString("Block");
				string nonBlockTypeName = LocalResources.GetString("Nonblock");
				foreach (DataExtraction.IDxTypeDescriptor td in discoveredTypeProperty)
				{
					// isDynBlock starts true for block references and turns false as soon as any
					// of the type's properties is a block attribute descriptor; non-block types
					// always get false.
					bool isBlock = (td.Type == typeof(DatabaseServices.BlockReference));
					bool isDynBlock = isBlock;
					bool selected = false;
					if (isBlock)
					{
						foreach (KeyValuePair<string, DataExtraction.IDxPropertyDescriptor> kvp in td.PropertyMap)
						{
							if (kvp.Value.PropertyDescriptor is DataExtraction.BlockAttributePropertyDescriptor)
							{
								isDynBlock = false;
								break;
							}
						}
					}
					
					// Mark the type selected if this is a new entity, if this is the first time the 
					// wizard runs (the selected type list is empty), or if this is an existing type 
					// (ie. this is not the first time the wizard is running but a new entity type is
					// encountered)
					selected = td.IsInUse;

					// If this is not the first time the entity extraction wizard is running and there
					// is no a new entity type in the current selection, do not select the new type
					if ( !mWizardData.ObjectPanelData.SelectAllType )
					{
						// When SelectAllType is off, the check mark comes from the saved
						// SelectedTypes list by global name instead of from IsInUse.
						selected = mWizardData.ObjectPanelData.SelectedTypes.Contains(td.GlobalName);
					}

					// Column order: selected flag, global name, display name, block or non-block
					// label, overridden display name, the isDynBlock flag and in-use flag.
					dt.Rows.Add(new object[] { selected, td.GlobalName, td.DisplayName, 
						isBlock ? blockTypeName : nonBlockTypeName, GetTypeDisplayName(td), isDynBlock, td.IsInUse });
				}
				return true;
			}
			catch (Autodesk.AutoCAD.Runtime.Exception ex)
			{
                // A missing file is reported in a message box and the method returns false; every
                // other engine error is rethrown to the caller.
                if (ex.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.FileNotFound)
                {
                    MessageBox.Show(string.Format(LocalResources.GetString("FileNotFound"), ""), LocalResources.GetString("Error"));
                }
				else
				{
					throw (ex);
				}
			}
			return false;
		}

	    /// <summary>
	    /// Prefers a user-edited name stored by global name in ObjectDisplayNamePair and falls back
	    /// to the type's own display name; a null type gives an empty string.
	    /// </summary>
	    private string GetTypeDisplayName(DataExtraction.IDxTypeDescriptor td)
	    {
	        if (td == null)
	        {
                return string.Empty;
	        }
            Dictionary<string, string> dictionaryOwner = this.WizardData.ObjectPanelData.ObjectDisplayNamePair;
	        if (dictionaryOwner != null && dictionaryOwner.ContainsKey(td.GlobalName) )
            {
                return dictionaryOwner[td.GlobalName];
            }
	        return td.DisplayName;
	    }

        /// <summary>
        /// Based on the result of discoverspropertytype, construct properties and OutputTable
        /// </summary>
        public void PopulatePropertyTable( bool commandLine )
        {
            // From the discoverPropertyType, insert all type information into OutputTable
            List <DataExtraction.IDxTypeDescriptor> discoveredTypeProperty =
                mExtractionSettings.DrawingDataExtractor.DiscoveredTypesAndProperties;
            // The property table is cleared and rebuilt, with each property appearing once even
            // when several types share it.
            DataTable dt = mWizardData.PropertyTable;
            dt.Clear();

            Hashtable globalNames = new Hashtable();
            Hashtable displayNames = new Hashtable();

            // Dialog mode lists only properties of the selected types and skips the two
            // object-type properties. The hashtables keep global names and display names unique.
            if (!commandLine)
            {
                // Show all properties in the container associate with the selected entity types
                foreach (DataExtraction.IDxTypeDescriptor td in discoveredTypeProperty)
                {
                    if (mWizardData.ObjectPanelData.SelectedTypes.Contains(td.GlobalName))
                    {
                        foreach (KeyValuePair<string, DataExtraction.IDxPropertyDescriptor> kvp in td.PropertyMap)
                        {
                            DataExtraction.IDxPropertyDescriptor pd = kvp.Value;

                            if ((pd.GlobalName == "AcDxObjectTypeName") ||
                                (pd.GlobalName == "AcDxObjectTypeGlobalName"))
                            {
                                continue;
                            }

                            if (!globalNames.Contains(pd.GlobalName))
                            {
                                globalNames.Add(pd.GlobalName, null);


                                // A repeated display name gets a counter: a second "Length"
                                // becomes "Length1", and if that is taken too, "Length2". The new
                                // name is written back into the descriptor itself, so later
                                // readers of the descriptor see it.
                                int nIndex = 1;
                                string strDisplayName = pd.DisplayName;
                                while (displayNames.Contains(strDisplayName))
                                {
                                    strDisplayName = pd.DisplayName + (nIndex++).ToString();
                                }
                                displayNames.Add(strDisplayName, null);
                                if (pd.DisplayName != strDisplayName)//different with original name
                                {
                                    pd.DisplayName = strDisplayName;//change the original one
                                }
                                string strDpyName = GetPropertyDisplayName(pd);

                                // Properties start unchecked in dialog mode.
                                dt.Rows.Add(new object[] { false, pd.GlobalName, pd.DisplayName, strDpyName, pd.Category, pd.PropertyType.Name });
                            }
                        }
                    }
                }
            }
            else
            {
                // command line should not need to be unique
                foreach (DataExtraction.IDxTypeDescriptor td in discoveredTypeProperty)
                {
                    // The command-line branch takes every property of every discovered type,
                    // including the object-type properties, checks them all, and keeps global
                    // names unique but not display names.
                    foreach (KeyValuePair<string, DataExtraction.IDxPropertyDescriptor> kvp in td.PropertyMap)
                    {
                        DataExtraction.IDxPropertyDescriptor pd = kvp.Value;

                        if (!globalNames.Contains(pd.GlobalName))
                        {
                            globalNames.Add(pd.GlobalName, null);

                            string strDpyName = GetPropertyDisplayName(pd);

                            dt.Rows.Add(new object[] { true, pd.GlobalName, pd.DisplayName, strDpyName, pd.Category, pd.PropertyType.Name });
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the user-edited name from PropertyDisplayPair when one exists for the global
        /// name, otherwise the descriptor's display name.
        /// </summary>
        private string GetPropertyDisplayName(DataExtraction.IDxPropertyDescriptor pd)
        {
            string strDpyName;
            Dictionary<string, string> dictionaryOwner = this.WizardData.PropertyPanelData.PropertyDisplayPair;
            if (dictionaryOwner != null && dictionaryOwner.ContainsKey(pd.GlobalName))
            {
                strDpyName = dictionaryOwner[pd.GlobalName];
            }
            else
            {
                strDpyName = pd.DisplayName;
            }
            return strDpyName;
        }

        /// <summary>
        /// Based on the result of discoverspropertytype, construct properties and OutputTable
        /// </summary>
        internal bool PopulateReportTable(bool commandLine)
        {
            DataExtraction.IDxDrawingDataExtractor dde = mExtractionSettings.DrawingDataExtractor;

			//Add two provided property;
			if(!mWizardData.PropertyPanelData.SelectedProperties.Contains("AcDxObjectTypeGlobalName"))
			{
                // Makes sure the two object-type properties are selected and come first. If the
                // global name is already present but the type name is not, the type name is
                // inserted at index 1, whatever sits there.
                mWizardData.PropertyPanelData.SelectedProperties.Insert(0, "AcDxObjectTypeGlobalName");
			}
            if (!mWizardData.PropertyPanelData.SelectedProperties.Contains("AcDxObjectTypeName"))
            {
                mWizardData.PropertyPanelData.SelectedProperties.Insert(1, "AcDxObjectTypeName");
            }
            
            // Dialog mode and template runs use the saved selections; a plain command-line run
            // selects every discovered type and property and writes those lists back into
            // WizardData.
            if (!commandLine || mWizardData.IsUsingTemplate)
            {
                dde.Settings.SetSelectedTypesAndProperties(dde.DiscoveredTypesAndProperties,
                    mWizardData.ObjectPanelData.SelectedTypes,
                    mWizardData.PropertyPanelData.SelectedProperties);
            }
            else
            {
                // if commandLine and not using template, check all the properties.
                List<string> allTypes = new List<string>();
                List<string> allProps = new List<string>();

                foreach (DataExtraction.IDxTypeDescriptor td in dde.DiscoveredTypesAndProperties)
                {
                    allTypes.Add(td.GlobalName);
                    foreach (KeyValuePair<string, DataExtraction.IDxPropertyDescriptor> kvp in td.PropertyMap)
                    {
                        DataExtraction.IDxPropertyDescriptor pd = kvp.Value;
                        if (!allProps.Contains(pd.GlobalName))
                        {
                            allProps.Add(pd.GlobalName);
                        }
                    }
                }

                mWizardData.ObjectPanelData.SelectedTypes = allTypes;
                mWizardData.PropertyPanelData.SelectedProperties = allProps;

                dde.Settings.SetSelectedTypesAndProperties(dde.DiscoveredTypesAndProperties, allTypes, allProps);
            }

            // Create report
            if (!commandLine)
            {
                // The error handler is added here and removed in the finally block; the progress
                // handler uses the same remove-then-add pattern as discovery.
                dde.OnProgress -= new DataExtraction.DxProgressHandler(ExtractionProgressHandler);
                dde.OnProgress += new DataExtraction.DxProgressHandler(ExtractionProgressHandler);
                dde.OnError += new DataExtraction.DxErrorHandler(DataExtraction.DxUtil.DrawingDataExtractor_OnError);
                
                m_progressMeter = ProgressMeterFactory.CreateUpdateMeter();
                m_progressMeter.SetProgressPara(this.ParentWizard.WizardBase as Form, 0,0);
                (this.ParentWizard.WizardBase as Form).Enabled = false;
			}

            try
            {
                // The counter is reset before extraction so that the warning reflects only this
                // run.
                m_nNonUniformBlockCount = 0;
                if ( !dde.ExtractData(mWizardData.GetRootDirectory()) )
                {
                    return false;
                }
            }
            catch (Autodesk.AutoCAD.Runtime.Exception ex)
            {
                throw (ex);
            }
            finally
            {
                if (!commandLine)
                {
                    dde.OnError -= new DataExtraction.DxErrorHandler(DataExtraction.DxUtil.DrawingDataExtractor_OnError);

                    (this.ParentWizard.WizardBase as Form).Enabled = true;
                    if (m_progressMeter != null)
                    {
                        m_progressMeter.Hide();
                        m_progressMeter.Dispose();
                    }
                    // In dialog mode the non-uniform block warning is a message box; on the
                    // command line it is written to the editor. Either way it appears even if
                    // extraction failed.
                    if (m_nNonUniformBlockCount > 0)
                    {
                        MessageBox.Show(LocalResources.GetString("WarningNonUniformBlocks.Message"), LocalResources.GetString("WarningNonUniformBlocks.Title"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                }
                else if ( m_nNonUniformBlockCount > 0)
                {
                    Editor ed = AcApplication.DocumentManager.MdiActiveDocument.Editor;
                    string strmsg = LocalResources.GetString("WarningNonUniformBlocks.Message");
                    ed.WriteMessage(strmsg);
                }
			}
            // Reached only after extraction succeeds, so a false return leaves the previous report
            // data in place.
            mWizardData.RefinePanelData.InitDxReport(dde.ExtractedData,
                dde.DiscoveredTypesAndProperties);
            return true;
        }

        internal void Finish(bool bCmdLine)
        {
            Editor ed = AcApplication.DocumentManager.MdiActiveDocument.Editor;
            
            try
            {
				// Builds the output DataTable from the refine page's table look only if none
				// exists yet, so an existing table is reused as is.
				if (mWizardData.AcDbTable == null)
				{
					// Okay, this is actually the point where we HAVE to use the new data set, as it
					// doesn't exist before, BUT the Property & Refine pages no longer exist.
					mWizardData.AcDbTable = mWizardData.RefinePanelData.TableLook.CreateAcDbTable();
				}
				if (mWizardData.OutputPanelData.IsExportFile)
				{
	                try
	                {
	                    DataSet dataSet = new DataSet();
	
	                    // We can't export to some file types if the table name is not explicitly set.
						mWizardData.AcDbTable.TableName = "Summary";
	                    dataSet.Tables.Add(mWizardData.AcDbTable.Copy());
	
	                    string filename = mWizardData.OutputPanelData.OutputFileName;
                        bool bExport = true;
                        // Only the command line asks before overwriting. "No" skips the export but
                        // still goes on to table placement, while a cancelled or unexpected answer
                        // returns and skips placement too.
                        if ((bCmdLine) && File.Exists(filename))
                        {
                            // File exists. Prompt for overwrite or not
                            PromptKeywordOptions promptKeywordOptions =
                                new PromptKeywordOptions(String.Format(LocalResources.GetString("IDS_OVERWRITE_FILE_PROMPT"),
                                filename) + LocalResources.GetString("IDS_YESNO_KEYWORDS_PROMPT"), "Yes No");
                            promptKeywordOptions.Keywords.Default = "Yes";
                            PromptResult pr = ed.GetKeywords(promptKeywordOptions);
                            if (pr.Status != PromptStatus.OK)
                            {
                                return;
                            }
                            if (pr.StringResult == "No")
                            {
                                bExport = false;
                            }
                            else if (pr.StringResult != "Yes")
                            {
                                // Unexpected value returned from prompt - do nothing
                                return;
                            }
                        }

                        if (bExport)
                        {
	                        DataExtraction.AdoOutput.SaveDataSetToFile( filename, dataSet, this.WizardData.OutputPanelData.OutputType );
                            // The confirmation is printed only if the file exists after saving.
                            if (File.Exists(filename))
                            {
                                string sMsg = String.Format(LocalResources.GetString("IDS_EXPORT_CONFIRMATION"), filename);
                                ed.WriteMessage(sMsg);
                            }
                        }
	                }
	                catch (System.IO.IOException ex)
	                {
                        if (bCmdLine)
                        {
                            ed.WriteMessage(ex.Message + "\n");
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(ex.Message, LocalResources.GetString("ExtractAlert"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        }
	                }
	            }

				// The table is placed only when the wizard is not editing an existing extraction
				// and the user asked for a table.
				if (!mWizardData.IsEditMode && mWizardData.OutputPanelData.IsInsertTable)
				{
					PlaceTable(bCmdLine);
				}
            }
            catch (System.IO.IOException ex1)
            {
				// Each of the three outer handlers reports to the command line or in a message box
				// depending on bCmdLine; other exception types reach the caller.
				if (bCmdLine)
				{
					ed.WriteMessage(ex1.Message + "\n");
				}
				else
				{
					System.Windows.Forms.MessageBox.Show(ex1.Message, LocalResources.GetString("ExtractAlert"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				}
            }
            catch (System.ArgumentNullException ex1)
            {
				if (bCmdLine)
				{
					ed.WriteMessage(ex1.Message + "\n");
				}
				else
				{
					System.Windows.Forms.MessageBox.Show(ex1.Message, LocalResources.GetString("ExtractAlert"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				}
            }
            catch (System.UnauthorizedAccessException ex1)
            {
				if (bCmdLine)
				{
					ed.WriteMessage(ex1.Message + "\n");
				}
				else
				{
					System.Windows.Forms.MessageBox.Show(ex1.Message, LocalResources.GetString("ExtractAlert"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
				}
            }
        }

        /// <summary>
        /// Returns null when the file does not exist, when loading throws, or when the loaded
        /// object is not a DxExtractionSettings.
        /// </summary>
        public DataExtraction.DxExtractionSettings LoadDxFile(string fileName)
        {
            try
            {
                FileInfo fileInfo = new FileInfo( fileName );
                if ( !fileInfo.Exists )
                {
                    throw new System.IO.FileNotFoundException();
                }

                return DataExtraction.DxExtractionSettings.FromFile( fileName, true, false ) as DataExtraction.DxExtractionSettings;
            }
            catch (System.Exception)
            {
                return null;
            }
        }
        #endregion
        //Progress meter while query drawinglist
        private void ExtractionProgressHandler(Object sender, DataExtraction.DxProgressEventArgs ea)
        {
            // Pumping messages lets the meter repaint and its cancel button register while
            // extraction blocks the UI thread.
            System.Windows.Forms.Application.DoEvents();
            // Null event data only resets the meter to zero and brings it to the front.
            if (ea == null)
            {
                m_progressMeter.CurrentValue = 0;
                m_progressMeter.Update();
                m_progressMeter.BringToFront();
                return;
            }
            // A non-uniform block event only bumps the counter and clears the flag on the event;
            // it does not update the meter.
            if ( ea.NonUniformBlock )
            {
                m_nNonUniformBlockCount++;
                ea.NonUniformBlock = false;
                return;
            }
            // Cancelling the meter is passed back to the extractor through CancelExport on the
            // next event.
            if ( m_progressMeter.canceled )
            {
                ea.CancelExport = true;
                return;
            }

            string filename = Path.GetFileName(ea.FileName);

            m_progressMeter.FileName = filename;
            // The text shows the current and total file numbers, and the bar maximum is updated
            // whenever the total changes.
            m_progressMeter.ProgressText = String.Format(LocalResources.GetString("ExtractionProgressText"), ea.CurFileNum, ea.TotalFileNum);
            if (m_progressMeter.DxprogressBar.Maximum != ea.TotalFileNum)
            {
                m_progressMeter.DxprogressBar.Maximum = ea.TotalFileNum;
            }

            m_progressMeter.CurrentValue = ea.CurFileNum;
            // The meter is shown only while the current file number does not exceed the total.
            if (ea.CurFileNum <= ea.TotalFileNum)
            {
                m_progressMeter.Show();
                m_progressMeter.Update();
                m_progressMeter.BringToFront();
            }
        }

        /// <summary>
        /// Closes any stream already open, rejects a null or empty name, and opens the file for
        /// writing. OpenOrCreate keeps an existing file without truncating it, and FileShare.Read
        /// lets others read it meanwhile.
        /// </summary>
        public bool OpenStream(string filename)
        {
            try
            {
                if (m_stream != null)
                {
                    m_stream.Close();
                    m_stream = null;
                }
                if (filename == null || filename == "")
                {
                    throw new System.ArgumentNullException("DxExtractionSetting contains no filename.");
                }

                m_stream = System.IO.File.Open(filename, FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read);

                return true;
            }
            catch(System.IO.IOException)
            {
                // On an I/O failure the stream is left null and a new IOException carrying the
                // file name is thrown.
                if (m_stream != null)
                {
                    m_stream.Close();
                }

                m_stream = null;
                throw new System.IO.IOException(filename);
            }
            catch (System.UnauthorizedAccessException e)
            {
                // Access errors also leave the stream null, and the original exception is thrown
                // again.
                if (m_stream != null)
                {
                    m_stream.Close();
                }

                m_stream = null;
                throw (e);
            }
        }

        /// <summary>
        /// Does the same as Dispose, so the manager can be reused with a later OpenStream.
        /// </summary>
        public void CloseStream()
        {
            if (m_stream != null)
            {
                m_stream.Close();
                m_stream = null;
            }
        }
    }
}

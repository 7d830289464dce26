/*
 * Lets the publish feature open a block template dialog and get back the path of the template file
 * that was saved. At extension load, MyApplication registers a static callback with
 * AcPublishServices. The callback builds a BlockTemplateDialogMgr, which prepares extraction
 * settings and a drawing list and then shows PublishBlockTemplateDialog modally. When editing an
 * existing template file, the settings are loaded from that file and its drawing references are
 * appended to the caller's list; otherwise fresh settings are created. ListViewCellEditEventArgs
 * adds a column index to the list-view label-edit arguments so that a single cell can be
 * identified.
 */
using System;
using System.Text;
using System.Data;
using System.Collections.Specialized;
using System.IO;
using System.Resources;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.DataExtraction.Integration;
using Autodesk.AutoCAD.Internal;

namespace Autodesk.AutoCAD.AcDxPublishUi
{
    public class BlockTemplateDialogMgr
    {
        /// <summary>
        /// Settings handed to the dialog: either loaded from the template file in edit mode or
        /// newly created.
        /// </summary>
        DxExtractionSettings   mDrawingDxSetting;
        /// <summary>
        /// Holds the caller's own collection rather than a copy, so drawings appended here are
        /// visible to the caller after the call.
        /// </summary>
        StringCollection    mDwgList;
        /// <summary>
        /// Set from the dialog after it closes, whatever the dialog result was.
        /// </summary>
        string             sBlkFilePath = "";

        public BlockTemplateDialogMgr()
        {
        }

        /// <summary>
        /// Gives the folder used to resolve relative drawing references; for example
        /// "C:\tpl\blocks.dxe" gives "C:\tpl", and a null or empty name gives the process's current
        /// directory.
        /// </summary>
        public static string GetRootDirectory( string strDxe )
        {
            if ( strDxe == null || strDxe.Length == 0 )
                return(Environment.CurrentDirectory);

            return(Path.GetDirectoryName(strDxe));
        }

        public bool InvokeBlockTemplateDialog(StringCollection dwgList, string blkFile, bool bEdit)
        {
            mDwgList = dwgList;

            // Edit mode loads only when a file name is given and the file exists; in every other
            // case the dialog still opens with the current settings.
            if( bEdit == true && blkFile.Length > 0 )
            {
                FileInfo fileInfo = new FileInfo(blkFile);

                if( fileInfo.Exists == true )
                {
                    try
                    {
                        mDrawingDxSetting = LoadDxFile(blkFile);
 
                        if(!DebugUtil.Verify(mDrawingDxSetting != null))
                            return(false);
 
                        IDxFileList   drawingList = mDrawingDxSetting.DrawingDataExtractor.Settings.DrawingList;
 
                        // References in the template are resolved against the template's own
                        // folder, not the current directory.
                        string rootDirectory = GetRootDirectory( blkFile );
                        string pathName;
                        foreach(IDxFileReference fileReference in drawingList.Files)
                        {
                            pathName = fileReference.Resolve( rootDirectory );
                            // Template and .sv$ entries are replaced by the active document's
                            // window title; any other non-drawing reference is dropped.
                            if( !isDwgName(pathName) )
                            {
                                if( pathName.ToLower().EndsWith( ".dwt", StringComparison.Ordinal ) ||
                                    pathName.ToLower().EndsWith( ".sv$", StringComparison.Ordinal ) )
                                    pathName = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Window.Text;
                                else
                                    continue;
                            }
                            mDwgList.Add( pathName);
                        }
                        // Folder selections are taken by their string form rather than resolved,
                        // and non-drawing names other than templates are still added here.
                        foreach(IDxFolder folder in drawingList.Folders)
                        {                           
                            foreach ( IDxFileReference fileRef in folder.SelectedFiles )
                            {
                                string fileName = fileRef.ToString();
                                if( !isDwgName(fileName) )
                                {
                                    if( fileName.ToLower().EndsWith( ".dwt", StringComparison.Ordinal ) ||
                                        fileName.ToLower().EndsWith( ".sv$", StringComparison.Ordinal ) )
                                        fileName = ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Window.Text;
                                }
                                mDwgList.Add( fileName);
                            }
                        }
                    }
                    catch(System.Exception e)
                    {
                        if( e != null )
                        {
                            MessageBox.Show( LocalResources.GetString("TemplateBad"),
                                                string.Format( LocalResources.GetString("MsgTitle"),
                                                HostApplicationServices.Current.Product.ToString()),
                                                System.Windows.Forms.MessageBoxButtons.OK);
                            return(false);
                        }
                    }
                }
            }
            else
            {
                mDrawingDxSetting = new DxExtractionSettings();
                mDrawingDxSetting.DrawingDataExtractor.Settings.ExtractFlags = (ExtractFlags)5;

                if( mDwgList.Count > 0)
                {
                    foreach( string str in mDwgList)
                    {
                        FileInfo fileInfo = new FileInfo(str.ToLower());
                    }
                }
            }
            // The dialog receives the same settings object and list, so edits made in the dialog
            // act on this manager's state.
            PublishBlockTemplateDialog dlg = new PublishBlockTemplateDialog(
                                                 mDrawingDxSetting,
                                                 mDwgList,
                                                 blkFile,
                                                 bEdit);

            // Blocks until the user closes the dialog.
            DialogResult result = ApplicationServices.Application.ShowModalDialog(dlg);

            sBlkFilePath = dlg.GetBlkFilePath();

            if (result == DialogResult.OK)
                return(true);
            else
                return(false);
        }

        /// <summary>
        /// Returns null when the file is missing, when loading throws, or when the loaded object is
        /// not a DxExtractionSettings, so callers must check for null.
        /// </summary>
        public DxExtractionSettings LoadDxFile(string fileName)
        {
            try
            {
                FileInfo fileInfo = new FileInfo(fileName);

                if( fileInfo.Exists == false )
                    throw(new System.IO.FileNotFoundException());

                return DxExtractionSettings.FromFile(fileName, false, true) as DxExtractionSettings;
            }
            catch(System.Exception)
            {
                return(null);
            }
        }

        public string GetBlockTemplateFilePath()
        {
            return( sBlkFilePath);
        }

        /// <summary>
        /// True only for names ending in ".dwg" (case-insensitive) that either exist on disk or
        /// start with "drawing"; so an unsaved "Drawing1.dwg" passes, while a missing
        /// "C:\x\plan.dwg" fails.
        /// </summary>
        static public bool isDwgName(string str)
        {
            if( str == null || str.Length ==0)
                return(false);

            if( str.ToLower().EndsWith( ".dwg", StringComparison.Ordinal ) )
            {
                if(System.IO.File.Exists(str))
                    return(true);

                if(str.ToLower().StartsWith( "drawing", StringComparison.Ordinal) )
                    return(true);
            }
            return(false);
        }
    }

    public class MyApplication : Autodesk.AutoCAD.Runtime.IExtensionApplication
    {
        public void Initialize()
        {
            ResourceManager rm = new ResourceManager(typeof(PublishBlockTemplateDialog));
            rm.GetString("label1.AccessibleDescription", new System.Globalization.CultureInfo(Autodesk.AutoCAD.Runtime.SystemObjects.DynamicLinker.ProductLcid, true));
            // From here on, the publish services call the static method below whenever a block
            // template dialog is requested.
            AcPublishServices.SetInvokePublishBlockTemplateDialogProc((InvokePublishBlockTemplateDialog)InvokePublishBlockTemplateDialog);
        }

        /// <summary>
        /// The out value is empty unless the dialog was closed with OK, and in that case it holds
        /// the path the dialog reported.
        /// </summary>
        public static bool InvokePublishBlockTemplateDialog(StringCollection srcDwgList, string blkfile, bool bEdit, out string savedBlkFile)
        {
            savedBlkFile = "";

            BlockTemplateDialogMgr blkMgr = new BlockTemplateDialogMgr();

            if(blkMgr.InvokeBlockTemplateDialog(srcDwgList, blkfile, bEdit) == true)
            {
                savedBlkFile = blkMgr.GetBlockTemplateFilePath();
                return(true);
            }
            return(false);
        }

        public void Terminate()
        {
        }
    }

    /// <summary>
    /// Carries both the row and the column of an edited list-view cell; the row is stored in the
    /// base class's item index.
    /// </summary>
    public class ListViewCellEditEventArgs : LabelEditEventArgs
    {
        protected int  m_colIndex;
        public ListViewCellEditEventArgs(int rowIndex, int colIndex, string sLabel) : base(rowIndex, sLabel)
        {
            m_colIndex = colIndex;
        }

        public int RowIndex
        {
            get
            {
                return(Item);
            }
        }

        public int ColumnIndex
        {
            get
            {
                return( m_colIndex);
            }
        }
    }
}

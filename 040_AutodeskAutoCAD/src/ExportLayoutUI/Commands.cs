/*
 * Implements the EXPORTLAYOUT command, which saves the current layout as a separate drawing file.
 * It resolves the current layout and lets CommandReadiness veto the run. It then loops over
 * FileUtilities.PromptForFilename and the export engine until a save succeeds, the user cancels,
 * or an error ends the command. After a save through the dialog interface it may open the new
 * file, but only once the loop and its document lock are over.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ExportLayout;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.Windows;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;

namespace Autodesk.AutoCAD.ExportLayoutUI
{
	[SuppressMessage("Style", "IDE0055:Fix formatting", Justification = "Preserving original formatting style")]
    public class Commands
    {
		/// <summary>
		/// Button identifiers of the file-created task dialog; the command compares the dialog
		/// result with the literal 1001, the OpenFile value.
		/// </summary>
		public enum FileCreatedChoice
		{
			OpenFile  = 1001,
			DoNotOpenFile = 1002
		}

		/// <summary>
		/// Session runs the command in the application context, so database access below takes a
		/// document lock; NoTileMode stops it from starting in model space.
		/// </summary>
		[CommandMethod("AcExportLayoutUI", "EXPORTLAYOUT", "EXPORTLAYOUT", CommandFlags.Session | CommandFlags.NoTileMode)]
        public void ExportLayout()
        {
            var doc = Application.DocumentManager.MdiActiveDocument;
			string exportFullPath = null;

			Boolean openFile = false;

			// When the command line interface is in use, no completion dialog is shown and the
			// file is never opened afterwards.
			bool bUseCLI = doc.Editor.UseCommandLineInterface;
			LayoutManager layoutManager = LayoutManager.Current;
			string currentLayoutName = layoutManager.CurrentLayout;
			ObjectId layoutId;
			using (doc.LockDocument())
			{
				layoutId = layoutManager.GetLayoutId(currentLayoutName);
			}

			if (CommandReadiness.CancelAndWriteErrorMessage(CommandReadiness.CurrentCommandState(layoutId.Database), bUseCLI))
			{
				return;
			}

			bool bTryAgain;
			do
			{
				// Reset on each pass. Only PromptStatus.None (a locked, invalid or unwritable
				// name) or a sharing violation sets it again.
				bTryAgain = false;
				var activeEditor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
				try
				{
					PromptStatus status = FileUtilities.PromptForFilename(doc.Name, currentLayoutName, ref exportFullPath);

					if (status == PromptStatus.Cancel)
					{
						// user pressed esc while at cmdline and it returns an empty string.
						return;
					}

					if (status == PromptStatus.None)
					{
						// invalid filename - let's try again and prompt for filename again.
						bTryAgain = true;
						// In a do-while, continue jumps to the condition, which is now true, so
						// the user is prompted again.
						continue;
					}

					using (doc.LockDocument())
					{
						Engine engine = Engine.Instance();
						engine.ProgressBarDescription = LocalResources.ProgressBarDescription;

						using (var tempDb = engine.ExportLayout(layoutId))
						{
							if (tempDb != null)
							{
								// need something to workaround isuse with extents not being recalculated. We force an update of extents to max points x=10, y=8 which corresponds to maximum size of template
								tempDb.Extmin = new Point3d(0, 0, 0);
								tempDb.Extmax = new Point3d(10, 8, 0);

								// A FileSharingViolation thrown in this block is caught below and
								// sends the user back to the filename prompt.
								tempDb.SaveAs(exportFullPath, DwgVersion.Current);

								if (!bUseCLI)
								{
									Dictionary<string, string> Values = new Dictionary<string, string>();
									Values.Add("FullPathAndFileName", exportFullPath);

									// SDI of 0 means multiple-document mode. The dialog result is
									// read only there, so in SDI mode openFile stays false.
									if (Convert.ToInt32(Application.GetSystemVariable("SDI")) == 0)
									{
										// mainwindow available only in MDI
										openFile = TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),
																				AcadTaskDialogs.ExportLayoutFileCreated,
																				Values).Show(Application.MainWindow.Handle) == 1001;
									}
									else
									{
										TaskDialog.CreateFromFile(AcadTaskDialogs.Source(),
																				AcadTaskDialogs.ExportLayoutFileCreatedSDI,
																				Values).Show(Application.MainWindow.Handle);
									}
								}
							}
							else
							{
								// A null result with any other engine status ends the attempt
								// without a message.
								if (engine.EngineStatus == Autodesk.AutoCAD.ExportLayout.ErrorStatus.ProxiesInXrefPresent)
								{
									activeEditor.WriteMessage(LocalResources.ExportLayoutAborted_ProxiesInXref);
								}
								else if (engine.EngineStatus == Autodesk.AutoCAD.ExportLayout.ErrorStatus.XrefBindVetoed)
								{
									activeEditor.WriteMessage(LocalResources.ExportLayoutAborted_XrefBindVetoed);
								}
							}
						}
					}
				}
				catch (Autodesk.AutoCAD.Runtime.Exception ex)
				{
					// Apart from this retry, an AutoCAD exception writes a message and ends the
					// command; exceptions of other types are not caught here.
					if (ex.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.FileSharingViolation)
					{
						bTryAgain = true;
					}
					else if (ex.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.UnsupportedContents)
					{
						activeEditor.WriteMessage(LocalResources.ExceptionUnsupportedObjects);
						return;
					}
					else
					{
						activeEditor.WriteMessage(LocalResources.ExceptionErrorMessage);
						return;
					}
				}
			} while (bTryAgain == true);

			if (openFile)
			{
				if (!(exportFullPath == null || exportFullPath.Length == 0))
				{
					// Runs outside the loop and the document lock; false opens the exported
					// drawing for editing rather than read-only.
					Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Open(exportFullPath, false);
				}
			}

		}

		// Adds lisp function "exportlayout"
		[LispFunction("EXPORTLAYOUT", "EXPORTLAYOUT")]
		[SuppressMessage("Style", "IDE0060:Remove unused parameter", Justification = "Required parameter from AutoCAD API")]
		public String ExportLayoutFunc(ResultBuffer args)
		{
			// Ignores its arguments and returns the save-dialog caption string.
			return LocalResources.ExportLayoutSaveFileDialogCaption;
		}
    }
}

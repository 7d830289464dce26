/*
 * Decides whether the export command may run against a given drawing database, and reports why
 * when it may not. CurrentCommandState runs a fixed series of checks on AutoCAD system variables
 * and the active document, and returns the first state that applies. CancelAndWriteErrorMessage
 * turns that state into a user message and a cancel flag, so callers pass one result straight into
 * the other.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

using System;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.ExportLayoutUI
{
    /// <summary>
    /// Outcomes of the readiness check; only OK lets the command proceed.
    /// </summary>
    internal enum CommandState
    { 
		OK,
		LayoutIsActive,
		DrawingNotActiveDocument,
		InBlockEditor,
		InRefEditMode,
		IsVPMaximized,		
		DrawingPartialOpened,
		DrawingHasBeenModified,
		Expired
    }

	[SuppressMessage("Style", "IDE0055:Fix formatting", Justification = "Preserving original formatting style")]
	internal sealed class CommandReadiness
	{
		/// <summary>
		/// Checks run in a fixed order and the first hit wins, so a model-space drawing in
		/// reference edit reports InRefEditMode. A database whose TileMode is set (model space)
		/// yields LayoutIsActive.
		/// </summary>
		internal static CommandState CurrentCommandState(Database exportDb)
		{
			if (IsExpired())
			{
				return CommandState.Expired;
			}

			if (IsInRefeditMode())
			{
				return CommandState.InRefEditMode;
			}

			if (IsInBlockEditor(exportDb))
			{
				return CommandState.InBlockEditor;
			}

			if (!IsLayoutActive(exportDb))
			{
				return CommandState.LayoutIsActive;
			}

			if (!IsDrawingActive(exportDb))
			{
				return CommandState.DrawingNotActiveDocument;
			}

			if (IsVpMaximized(exportDb))
			{
				return CommandState.IsVPMaximized;
			}

			return CommandState.OK;
		}

		/// <summary>
		/// Returns true, meaning cancel, for every state except OK. Expiry appears as a modal
		/// warning box, while other failures are written to the active document's command line.
		/// </summary>
		internal static bool CancelAndWriteErrorMessage(CommandState cmdState, bool bUseCli)
		{
			var editor = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
			var result = true;

			switch (cmdState)
			{
				case CommandState.LayoutIsActive:
					editor.WriteMessage(LocalResources.ModelSpaceError);
					break;
				case CommandState.DrawingNotActiveDocument:
					editor.WriteMessage(LocalResources.DrawingInActive);
					break;
				case CommandState.InBlockEditor:
					editor.WriteMessage(LocalResources.InBlockEditor);
					break;
				case CommandState.IsVPMaximized:
					editor.WriteMessage(LocalResources.InVPMaximizedState);
					break;
				case CommandState.InRefEditMode:
					editor.WriteMessage(LocalResources.InRefEditMode);
					break;
                case CommandState.Expired:
                    MessageBox.Show(LocalResources.TimeBombMessage, LocalResources.TimeBombTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    break;
				case CommandState.OK:
					result = false;
					break;
				case CommandState.DrawingPartialOpened:
					editor.WriteMessage(LocalResources.DrawingPartialOpened);
					break;
				case CommandState.DrawingHasBeenModified:
					editor.WriteMessage(LocalResources.NotSavedLatest);
					break;
			}
			return result;
		}

		private static bool IsExpired()
		{
			return false;
		}

		private static bool IsLayoutActive(Database exportDb)
		{
			return !exportDb.TileMode;
		}

		private static bool IsDrawingActive(Database exportDb)
		{
			// This is a reference comparison: the export database must be the very Database object
			// of the active document.
			return (Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database == exportDb);
		}

		private static bool IsInBlockEditor(Database exportDb)
		{
			// BLOCKEDITOR is compared with 1; only that value counts as being in the block editor.
			return (Convert.ToInt32(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("BLOCKEDITOR")) == 1);
		}

		private static bool IsInRefeditMode()
		{
			var strRefEditName = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("REFEDITNAME") as string;
			// A name made only of whitespace counts as not being in reference edit.
			return (strRefEditName != null && strRefEditName.Trim().Length > 0);
		}

		private static bool IsVpMaximized(Database exportDb)
		{
			// Only the value 1 of VPMAXIMIZEDSTATE counts as a maximized viewport.
			return (Convert.ToInt32(Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("VPMAXIMIZEDSTATE")) == 1);
		}
	}
}

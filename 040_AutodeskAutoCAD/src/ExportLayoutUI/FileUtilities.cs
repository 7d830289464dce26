using System;
using System.IO;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;

namespace Autodesk.AutoCAD.ExportLayoutUI 
{

	/// <summary>
	/// Every prompt outcome is folded into three results: Cancel ends the command, None means
	/// prompt again, and OK means exportFilename holds a name that passed all checks.
	/// </summary>
	internal class FileUtilities
	{
		// No reason to catch exception if this code executes outside of a valid command
		//									(this exception has to propagate up in the case of running on an invalid drawing)
		internal static PromptStatus PromptForFilename(string documentName, string layoutName, ref string exportFilename)
		{
			PromptSaveFileOptions pfo = new PromptSaveFileOptions(LocalResources.ExportLayoutSaveFileDialogCaption); // tooltip for acad wheel
			pfo.DialogCaption = LocalResources.ExportLayoutSaveFileDialogCaption;

			FileInfo curDwgFileInfo = new FileInfo(documentName);
			pfo.InitialDirectory = curDwgFileInfo.DirectoryName;	
			pfo.Filter = LocalResources.dwgFilter;
			pfo.InitialFileName = GetSuggestedFilename(curDwgFileInfo, layoutName);
			pfo.ForceOverwriteWarningForScriptsAndLisp = false;
			pfo.DisplaySaveOptionsMenuItem = true;
			pfo.DeriveInitialFilenameFromDrawingName = false;

			// Goes through the active document's editor, so it assumes a document is open.
			PromptFileNameResult promptResult = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.GetFileNameForSave(pfo);

			// An empty string is the command-line Esc case and is tested before the Status check,
			// so it ends the command, not a retry.
			if (promptResult.StringResult != null && promptResult.StringResult.Length == 0)
			{
				// if ESC while at the Command line, result is "" - We want to abort the operation.
				return PromptStatus.Cancel;            // We use PromptStatus.Cancel to indicate abort
			}

			if (promptResult.StringResult == null)
			{
				// Then IDmgOk/Save button pressed, result was not "" and was null, deemed impossible as per AutoCAD API.
				return PromptStatus.Cancel;            // We use PromptStatus.Cancel to indicate abort
			}

			// .Status Property can only have one value of those listed in the inherited PromptStatus enumerator
			if (promptResult.Status != PromptStatus.OK)
			{
				// Then the GUI based filename dialog is active and Cancel button or X in dialogbox was clicked or Esc pressed. We will end
				return PromptStatus.Cancel;            // We use PromptStatus.Cancel to indicate abort
			}

			// presumably, we had a valid filename
			exportFilename = promptResult.StringResult;

			// Checks run in order: locked, then invalid name, then not writable. Each shows a
			// message box and returns None, so the caller prompts again.
			if (Autodesk.AutoCAD.ApplicationServices.Core.Application.IsFileLocked(exportFilename))
			{
				MessageBox.Show(string.Format(LocalResources.FileInUseErrorMessage, exportFilename), LocalResources.ExportLayoutCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return PromptStatus.None;
			}

			if (ValidateOutputFilename(exportFilename) == false)
			{
				// I don't think we can get this situation but if we do - ask user to provide valid filename
				MessageBox.Show(string.Format(LocalResources.InvalidFilenameErrorMessage, exportFilename), LocalResources.ExportLayoutCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return PromptStatus.None;
			}

			// This check can leave an empty file behind if the name did not exist yet.
			if (FileIsWritable(exportFilename) == false)
			{
				// User does not have write access to filename currently chosen
				MessageBox.Show(string.Format(LocalResources.FileNotWritableErrorMessage, exportFilename), LocalResources.ExportLayoutCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return PromptStatus.None;
			}


			return PromptStatus.OK;
		}

		/// <summary>
		/// Builds "&lt;drawing name without extension&gt;_&lt;layout&gt;". The layout part is cut
		/// so that directory, separator, file name, underscore and layout fit within 258
		/// characters.
		/// </summary>
		internal static string GetSuggestedFilename(FileInfo curDwgFileInfo, string layoutName)
		{
			int iLastPeriodPos = curDwgFileInfo.Name.LastIndexOf(".", StringComparison.Ordinal);

			string suggestedFilename;

			if (iLastPeriodPos == -1)
			{
				suggestedFilename = curDwgFileInfo.Name;
			}
			else
			{
				suggestedFilename = curDwgFileInfo.Name.Substring(0, iLastPeriodPos);
			}

			// One is added for the separator unless the directory already ends in one.
			int characterOffset = curDwgFileInfo.DirectoryName.Length;
			if (curDwgFileInfo.DirectoryName.LastIndexOf(Path.DirectorySeparatorChar) != (curDwgFileInfo.DirectoryName.Length - 1))
			{
				// directory name does not end in slash.
				characterOffset++;
			}
			// This counts the full file name, including its extension. Example: a 20-character
			// directory plus separator gives 21; with a 10-character name and a 240-character
			// layout, 21 + 10 + 1 + 240 - 258 = 14, so 14 characters are cut.
			int suffixLength = characterOffset + curDwgFileInfo.Name.Length + 1 + layoutName.Length - 258;
			if (suffixLength > 0)
			{
				if (suffixLength >= layoutName.Length)
				{
					// Keeps at least one character of the layout name even if the path is still
					// too long.
					suffixLength = layoutName.Length - 1;
				}
				layoutName = layoutName.Substring(0, layoutName.Length - suffixLength);
			}

			// Path.MaxPath = 259

			return suggestedFilename + "_" + layoutName;
		}

		internal static bool FileIsWritable(string filename)
		{
			try
			{
				// OpenOrCreate creates the file if it is missing, so a passing check leaves a file
				// on disk.
				using (FileStream ns = new FileStream(filename, FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read))
				{
					ns.Close();
				}

				return true;
			}
			catch (IOException)
			{
				return false;
			}
			catch (UnauthorizedAccessException)
			{
				return false;
			}
		}

		internal static bool ValidateOutputFilename(string sUserInput)
		{
			try
			{
				// Rejects a name with no base part, such as one made only of an extension.
				if (Path.GetFileNameWithoutExtension(sUserInput).Length == 0)
				{
					return false;
				}

				// We  check to see if a "relative filename" was passed in or an embedded path
				if (sUserInput.IndexOfAny(Path.GetInvalidPathChars()) != -1)
				{
					return false;
				}

				// We do a second check to see if after we check to see if the name is a valid path, 
				// the "filename" portion is also valid.
				if (Path.GetFileName(sUserInput).IndexOfAny(Path.GetInvalidFileNameChars()) != -1)
				{
					return false;
				}
			}
			catch (ArgumentException)
			{
				// if it's an invalid character in the path then return false. No starting messagebox necessary.
				// We don't pass ArgumentExceptions back up to the application as it can be a PIA to stop/resume an application
				return false;
			}

			return true;
		}
	}
}

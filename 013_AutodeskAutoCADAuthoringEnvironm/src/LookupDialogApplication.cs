/*
 * When AutoCAD loads the extension, Initialize registers static callbacks with AcAeNetServices,
 * and native code then calls them to open the lookup, block properties table and settings dialogs
 * modally. The two ObjectId-based table callbacks open the table for read inside their own
 * transaction. They commit only when the dialog returns OK and abort otherwise.
 * InvokeBTableDialog2 instead receives an open table, disposes it when done, and returns a row
 * index rather than a flag.
 */
using Autodesk.AutoCAD;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.Windows;
using Autodesk.AutoCAD.Runtime;
using System.CodeDom;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Resources;
using System.Runtime.CompilerServices;
using System.Text;
using System.Windows.Forms;
using MgdAcApplication = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.AuthoringEnvironment
{
	public class LookupDialogApplication : IExtensionApplication
	{
		public void Terminate()
		{
		}

		public void Initialize()
		{
			ResourceManager resourceManager = new ResourceManager(typeof(LookupDialog));
			resourceManager.GetString("OkBtn.AccessibleDescription", new CultureInfo(SystemObjects.DynamicLinker.ProductLcid, true));
			// Each delegate wraps one static method of this class; Terminate undoes none of these
			// registrations.
			AcAeNetServices.SetInvokeLookupDialogProc(new InvokeLookupDialog(LookupDialogApplication.InvokeLookupDialog));
			AcAeNetServices.SetInvokeBTableDialogProc(new InvokeBTableDialog(LookupDialogApplication.InvokeBTableDialog));
			AcAeNetServices.SetInvokeBTableDialog2Proc(new InvokeBTableDialog2(LookupDialogApplication.InvokeBTableDialog2));
			AcAeNetServices.SetInvokeBTableDialog3Proc(new InvokeBTableDialog3(LookupDialogApplication.InvokeBTableDialog3));
			AcAeNetServices.SetInvokeBESettingsProc(new InvokeBESettings(LookupDialogApplication.InvokeBESettings));
		}

		public static bool InvokeLookupDialog(ObjectId lookupActionId)
		{
			return MgdAcApplication.ShowModalDialog(new LookupDialog(lookupActionId)) == DialogResult.OK;
		}

		public static bool InvokeBTableDialog(ObjectId tableId)
		{
			bool flag;
			using (Transaction transaction = tableId.Database.TransactionManager.StartTransaction())
			{
				DialogResult dialogResult = DialogResult.Cancel;
				// The `as` cast yields null when the id names some other kind of object, which
				// leads to the error branch.
				using (BlockPropertiesTable blockPropertiesTable = transaction.GetObject(tableId, OpenMode.ForRead) as BlockPropertiesTable)
				{
					if (blockPropertiesTable == null)
					{
						string @string = LocalResources.GetString("ErrNotLookupAction");
						Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(@string);
						// On this early return the transaction is committed and then disposed by
						// the using block; nothing was changed, and false is returned.
						transaction.Commit();
						return false;
					}
					// Unlike InvokeBTableDialog3, this passes true as the last argument instead of
					// a caller-supplied value, and the dialog is not disposed here.
					dialogResult = MgdAcApplication.ShowModalDialog(new BlockPropertiesTableDialog(blockPropertiesTable, true, blockPropertiesTable.DefaultActiveRowIndex, true));
				}
				// Committing keeps edits made through the dialog; on any other result, Abort
				// discards them.
				if (dialogResult == DialogResult.OK)
				{
					transaction.Commit();
				}
				else
				{
					transaction.Abort();
				}
				flag = dialogResult == DialogResult.OK;
			}
			return flag;
		}

		public static bool InvokeBTableDialog3(ObjectId tableId, bool bNew)
		{
			bool flag;
			using (Transaction transaction = tableId.Database.TransactionManager.StartTransaction())
			{
				DialogResult dialogResult = DialogResult.Cancel;
				using (BlockPropertiesTable blockPropertiesTable = transaction.GetObject(tableId, OpenMode.ForRead) as BlockPropertiesTable)
				{
					if (blockPropertiesTable == null)
					{
						string @string = LocalResources.GetString("ErrNotLookupAction");
						Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(@string);
						transaction.Commit();
						return false;
					}
					// Same flow as InvokeBTableDialog, except the caller chooses the final
					// constructor flag and the dialog is disposed after it closes.
					using (BlockPropertiesTableDialog blockPropertiesTableDialog = new BlockPropertiesTableDialog(blockPropertiesTable, true, blockPropertiesTable.DefaultActiveRowIndex, bNew))
					{
						dialogResult = MgdAcApplication.ShowModalDialog(blockPropertiesTableDialog);
					}
				}
				if (dialogResult == DialogResult.OK)
				{
					transaction.Commit();
				}
				else
				{
					transaction.Abort();
				}
				flag = dialogResult == DialogResult.OK;
			}
			return flag;
		}

		public static int InvokeBTableDialog2(BlockPropertiesTable table, int activeRow)
		{
			int activeRowIndex;
			// The using block disposes the caller's table, so the caller must not use it after
			// this call returns.
			using (table)
			{
				BlockPropertiesTableDialog blockPropertiesTableDialog = new BlockPropertiesTableDialog(table, false, activeRow, true);
				// If the user confirms with row 3 active, 3 is returned; on any non-OK result the
				// method returns -1, even when activeRow was valid.
				activeRowIndex = ((MgdAcApplication.ShowModalDialog(blockPropertiesTableDialog) == DialogResult.OK) ? blockPropertiesTableDialog.ActiveRowIndex : -1);
			}
			return activeRowIndex;
		}

		public static void InvokeBESettings()
		{
			// Shown through ShowModalWindow, not ShowModalDialog like the other callbacks, and its
			// result is ignored.
			Autodesk.AutoCAD.ApplicationServices.Core.Application.ShowModalWindow(new BESettingsWindow());
		}
	}
}

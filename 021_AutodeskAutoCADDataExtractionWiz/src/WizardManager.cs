/*
 * Drives a multi-page wizard inside the AutoCAD host. Pages are registered with AddPanel, and a
 * dialog that supplies the navigation buttons and a root panel is attached with SetDialog.
 * RunWizard then shows the first page and opens the dialog modally. Button clicks move an index
 * through the page list, either by position or by jumping to a named target, and InitPanel swaps
 * the shown page, updates the buttons and sets the title. Closing asks for confirmation when Dirty
 * is set and can delete an extraction output file that is still empty. One static instance is
 * exposed through Instance, set in the constructor and cleared on Dispose.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using AD = Autodesk.AutoCAD.DatabaseServices;
using AcAp = Autodesk.AutoCAD.ApplicationServices.Application;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// Contract for the hosting form: SetDialog requires the Previous, Next and Finish buttons and
	/// UIRoot to be non-null, while Cancel may be null.
	/// </summary>
	public interface IWizardDialog
	{
		Button NavigatePrevious{get;}
		Button NavigateNext{get;}
		Button NavigateFinish{get;}
		Button NavigateCancel{get;}
		Panel UIRoot{get;}
	}

	/// <summary>
	/// Implemented by each page; InitPanel reads these flags to set the buttons, then calls
	/// InitPanel when moving forward and BackPanel when moving back.
	/// </summary>
	public interface IWizardPanel
	{
		bool ShowNavigatePrevious{get;}
		bool ShowNavigateNext{get;}
		bool EnableNavigateNext{get;}
		bool ShowNavigateFinish{get;}
		bool ShowNavigateCancel{get;}
		void InitPanel();
		void BackPanel();
	}

	/// <summary>
	/// Optional for pages; NavigateName must be unique among added pages, and when
	/// SupportNamedNavigation is true the target names steer Next and Previous instead of list
	/// order.
	/// </summary>
	public interface IWizardNavigation
	{
		bool SupportNamedNavigation{get;}
		string NavigateName{get;}
		string NavigatePreviousTarget{get;}
		string NavigateNextTarget{get;}
	}

	public class WizardManager:IDisposable
	{
		/// <summary>
		/// Each construction replaces the static Instance, so the most recently created manager is
		/// the one returned; it also links the extraction manager back to this wizard.
		/// </summary>
		public WizardManager()
		{
			m_me = this;
			dataExtractionManager.ParentWizard = this;
		}

		public void Dispose()
		{
			// The foreach casts each entry to WizardPanelWithNavigation, and the null-conditional
			// call skips null entries.
			foreach( WizardPanelWithNavigation p in wizardPanels )
            {
            	p?.Dispose();
            }

			wizardPanels.Clear();
			this.dataExtractionManager.Dispose();

			m_me = null; // denote the fact that the wizard manager is no longer available of anyone.
		}
		
		[DllImport("User32.dll", CharSet=CharSet.Auto)]
		private static extern bool EnableWindow(IntPtr hWnd, bool bEnable);

        #region Public Static Members
        public static WizardManager Instance
        {
            get { return m_me; }
        }

        /// <summary>
        /// Returns an empty string when no document is open; otherwise joins the DWGPREFIX folder
        /// and the DWGNAME file name, so a folder prefix and Plan.dwg give the full path to
        /// Plan.dwg.
        /// </summary>
        public static string CurrentDwgFileName
        {
            get
            {
                // Get both the file name and base path
                if ( Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.Count == 0 )
                {
                    return "";
                }

                string strDWGNAME = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("DWGNAME") as string;
                string strDWGPREFIX = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("DWGPREFIX") as string;

                return System.IO.Path.Combine(strDWGPREFIX, strDWGNAME);
            }
        }
        #endregion

        /// <summary>
        /// When true, closing before Finish asks the user to confirm quitting; when false the
        /// wizard closes without asking.
        /// </summary>
        public bool Dirty
		{
			set { m_dirty = value; }
			get { return  m_dirty; }
		}

		public void SetDialog(WizardBase dialog)
		{
			// The implicit conversion only compiles because WizardBase implements IWizardDialog,
			// so this null check fails only when the dialog argument itself is null.
			IWizardDialog wizardDialog = dialog;

			if ( wizardDialog != null )
			{
				if ( wizardDialog.NavigatePrevious == null )
					throw new System.Exception("Wizard dialogs must have a Previous Button");
				if ( wizardDialog.NavigateNext == null )
					throw new System.Exception("Wizard dialogs must have a Next Button");
				if ( wizardDialog.NavigateFinish == null )
					throw new System.Exception("Wizard dialogs must have a Finish Button");
				if ( wizardDialog.UIRoot == null )
					throw new System.Exception("Wizard dialogs must have a non null UI Root");
			}
			else
			{
				throw new System.Exception("Wizard dialogs must support IWizardDialog");
			}
			
			// NavigateCancel is not null-checked above, so it is wired only when the dialog has
			// one.
			this.wizardDialog = wizardDialog;
			// Handlers are added, not replaced, so calling SetDialog twice on the same dialog
			// would run each navigation handler twice per click.
			this.wizardDialog.NavigatePrevious.Click += new System.EventHandler(Wizard_NavigatePrevious);
			this.wizardDialog.NavigateNext.Click += new System.EventHandler(Wizard_NavigateNext);
			if ( this.wizardDialog.NavigateCancel != null )
				this.wizardDialog.NavigateCancel.Click += new System.EventHandler(Wizard_NavigateCancel);
			this.wizardDialog.NavigateFinish.Click += new System.EventHandler(Wizard_NavigateFinish);

			// Closing is hooked so that every close, including the window's close box, passes
			// through Wizard_Closing.
			dialog.Closing += new CancelEventHandler(Wizard_Closing);
		}

		/// <summary>
		/// Pages are shown in the order added; a control that isn't an IWizardPanel is rejected,
		/// and a duplicate NavigateName throws before the page is added, leaving the list
		/// unchanged.
		/// </summary>
		public void AddPanel(Control pnl)
		{
			IWizardPanel panel = pnl as IWizardPanel;
			IWizardNavigation nav = pnl as IWizardNavigation;
			
			if ( panel == null )
				throw new System.Exception("Wizard panels must support IWizardPanel");
			
			if ( nav != null ) // Check for naming issues
			{
				if ( wizardPanelNameMap.ContainsKey(nav.NavigateName) )
					throw new System.Exception("Wizard Navigation Panels can't share names");
				wizardPanelNameMap[nav.NavigateName] = nav;
			}

			wizardPanels.Add(panel);
		}

		public void Wizard_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			// Once Finish has set complete, the close proceeds with no prompt and no file cleanup.
			if ( !complete  )
			{
				// Set the parent to the mainWnd
				System.IntPtr mainWndPtr = Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle;

				Autodesk.Windows.TaskDialog dialog = Autodesk.Windows.TaskDialog.CreateFromFile(
					Autodesk.AutoCAD.Internal.AcadTaskDialogs.Source(),
					Autodesk.AutoCAD.Internal.AcadTaskDialogs.AcDxWizardQuitWizard,
					null);

				// If the prompt can't be loaded, the close goes ahead without asking.
				if (dialog == null)
					return;

				// With Dirty false no prompt is shown and result stays Yes, so the wizard exits
				// directly.
				Autodesk.Windows.TaskDialogResult result = Autodesk.Windows.TaskDialogResult.Yes;

				if (true == this.Dirty)
				{
					// The prompt is parented to the wizard form when it is the sender, otherwise
					// to the AutoCAD main window.
					if ( sender is WizardBase _ )
						mainWndPtr = ((WizardBase)sender).Handle;
					result = (Autodesk.Windows.TaskDialogResult)dialog.Show(mainWndPtr);
				}

				// Yes == Exit
				if (result != Autodesk.Windows.TaskDialogResult.Yes)
				{
					// Declining re-enters the current page through InitPanel with back, which
					// calls its BackPanel and refreshes the buttons, and then the close is
					// cancelled.
					IWizardPanel wp = this.wizardPanels[ this.wizardIndex ] as IWizardPanel;

					if ( wp != null )
						this.InitPanel( wp as Control, WizardManager.NavigateType.back);

					e.Cancel = true;
				}
				else
				{
					// flush/delete the file if no data was written yet
					if(   this.DataExtractionManager.WizardData.IsCreateDxeFile
					   && this.DataExtractionManager.Stream != null 
					   && this.DataExtractionManager.Stream is System.IO.FileStream )
					{
						// The stream is closed first so its length on disk is final; a file still
						// at zero bytes is deleted so a quit run leaves no empty output behind.
						System.IO.FileStream fileStream = this.DataExtractionManager.Stream as System.IO.FileStream;
						fileStream.Close();
						System.IO.FileInfo fileInfo = new System.IO.FileInfo(fileStream.Name);
						if(fileInfo.Length == 0)
							fileInfo.Delete();
					}
				}
			}
		}
		
		public bool	Complete
		{
			get { return complete; }
		}
		
		public IWizardDialog WizardBase
		{
			get { return wizardDialog; }
		}
		
		public ArrayList Panels
		{
			get { return wizardPanels;}
		}

		public ExtractionManager DataExtractionManager
		{
			get { return dataExtractionManager; }
		}
		
		/// <summary>
		/// The current page may veto through TryFinish; otherwise the page is removed from UIRoot
		/// and complete is set before Close, so Wizard_Closing skips the quit prompt.
		/// </summary>
		public void Wizard_NavigateFinish(object sender, System.EventArgs e)
		{
			DesignablePanelWithNavigation dp = wizardPanels[wizardIndex] as DesignablePanelWithNavigation;
			
			if ( dp != null && !dp.TryFinish() )
				return;
			
			wizardDialog.UIRoot.Controls.Clear();
			complete = true;
			(wizardDialog as Form).Close();
		}
		
		/** Navigation Event Handlers **/		
		public void Wizard_NavigateCancel(object sender, System.EventArgs e)
		{
			// TryCancel may veto; otherwise the close runs through Wizard_Closing, which may still
			// prompt and keep the wizard open.
			DesignablePanelWithNavigation dp = wizardPanels[wizardIndex] as DesignablePanelWithNavigation;
			
			if ( dp != null && !dp.TryCancel() )
				return;
			
			(wizardDialog as Form).Close();
		}

		public void Wizard_NavigateNext(object sender, System.EventArgs e)
		{
			DesignablePanelWithNavigation dp = wizardPanels[wizardIndex] as DesignablePanelWithNavigation;
			
			if ( dp != null && !dp.TryNext() )
				return;
			
			/** Jump to a predefined spot **/
			IWizardNavigation wn = wizardPanels[wizardIndex] as IWizardNavigation;

			// A named Next target that isn't registered sets the index to Count; with 4 pages, an
			// unknown target gives wizardIndex 4, which the check below treats as having run past
			// the end.
			if ( wn != null && wn.SupportNamedNavigation )
			{
				if ( wizardPanelNameMap.ContainsKey(wn.NavigateNextTarget) )
					wizardIndex = wizardPanels.IndexOf(wizardPanelNameMap[wn.NavigateNextTarget]);
				else
					wizardIndex = wizardPanels.Count;
			}
			else
				//else just go next
				++wizardIndex;

			/* Have we gone too far? */
			if ( wizardIndex == wizardPanels.Count )
			{
				this.Wizard_NavigateFinish(sender, e);
				return;
			}

			Control pnl = wizardPanels[wizardIndex] as Control;

			if ( pnl != null )
			{
				this.InitPanel( pnl , WizardManager.NavigateType.next);
				if ( wizardDialog != null )
					wizardDialog.NavigateNext.Focus();
			}
		}

		public void Wizard_NavigatePrevious(object sender, System.EventArgs e)
		{
			DesignablePanelWithNavigation dp = wizardPanels[wizardIndex] as DesignablePanelWithNavigation;
			
			if ( dp != null && !dp.TryPrevious() )
				return;

			/** Jump to a predefined spot **/
			IWizardNavigation wn = wizardPanels[wizardIndex] as IWizardNavigation;

			// Unlike Next, an unknown named Previous target leaves the page unchanged, and at
			// index 0 Previous does nothing.
			if ( wn != null && wn.SupportNamedNavigation )
			{
				if ( wizardPanelNameMap.ContainsKey(wn.NavigatePreviousTarget) )
					wizardIndex = wizardPanels.IndexOf(wizardPanelNameMap[wn.NavigatePreviousTarget]);
				else
					return;
			}
			else if ( wizardIndex > 0 )  /** Just go Previous **/
				--wizardIndex;
			else
				return;
			
			Control pnl = wizardPanels[wizardIndex] as Control;

			if ( pnl != null )
			{
				this.InitPanel(pnl, WizardManager.NavigateType.back);
				if ( wizardDialog != null )
					wizardDialog.NavigatePrevious.Focus();
			}
		}

		/** Wizard Execution **/
		public void RunWizard()
		{
			//If there are no panels available exit
			if ( wizardPanels.Count == 0 )
				throw new System.Exception("Must add panels to the wizard");

			// A wizard can be run only before its first start or after it completed; wizardIndex
			// stays -1 until the first run.
			if ( wizardIndex != -1 && !complete )
				throw new System.Exception("Wizard has already been started");
			
			complete = false;
			wizardIndex = 0;
			
			Control pnl = wizardPanels[wizardIndex] as Control;

			if ( pnl != null )
				this.InitPanel(pnl, WizardManager.NavigateType.next);
			
			// The using block disposes the form once the modal dialog returns, so a later run
			// needs a new dialog attached through SetDialog.
			using ( var form = wizardDialog as WizardBase )
			{
				// Set the parent to the mainWnd
				form.Parent = Control.FromHandle(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle);
				// ShowModalDialog blocks until the form is closed by Finish, Cancel or the close
				// box.
				AcAp.ShowModalDialog(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle, form, false);
			}
		}

		enum NavigateType
		{
			back = 0,
			next = 1,               
		}

		/// <summary>
		/// Returns true only when the drawing already has a name; for an unnamed drawing it offers
		/// to save, queues a save-as if chosen, and returns false either way, so extraction must
		/// wait.
		/// </summary>
		public bool SaveCurrentDwgBeforeExtract()
		{
			try
			{
				// DWGTITLED == 0 is unnamed file
				if ( (short)AcAp.GetSystemVariable("DWGTITLED") == 0 )
				{
					// Set the parent to the mainWnd
					System.IntPtr mainWndPtr = Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle;

					Autodesk.Windows.TaskDialog dialog = Autodesk.Windows.TaskDialog.CreateFromFile(
						Autodesk.AutoCAD.Internal.AcadTaskDialogs.Source(),
						Autodesk.AutoCAD.Internal.AcadTaskDialogs.AcDxWizardUnsavedDrawing,
						null);

					if (dialog == null)
						return false;
					
					var result = dialog.Show(mainWndPtr);

					if ( result == Autodesk.AutoCAD.Internal.AcadTaskDialogs.AcDxWizardUnsavedDrawing_SaveDrawingButon)
					{
						Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
						// SendStringToExecute queues the command rather than running it at once,
						// which is why completion is left to the listener and false is returned.
						FileSaveEventListener listener = new FileSaveEventListener(doc);	//Event listener for the saveas completion
						doc.SendStringToExecute("_saveas\n", true, false, false);
					}
					return false;
				}
			}
			catch(Autodesk.AutoCAD.Runtime.Exception ex)
			{
				// A missing system variable is treated as not ready and returns false; other
				// AutoCAD errors are rethrown.
				if (ex.ErrorStatus == Autodesk.AutoCAD.Runtime.ErrorStatus.KeyNotFound)
					return false;
				else
					throw ex;
			}
			
			return true;
		}

		///////////////////////
		// Event Handlers and Support for Navigation
		//////////////////////

		private bool m_dirty;
		/// <summary>
		/// Shared through Instance; null until a manager is constructed.
		/// </summary>
		private static WizardManager m_me;
		
		/// <summary>
		/// Runs on every page change; Previous and Finish each use one flag for both Enabled and
		/// Visible, while Next takes visibility from ShowNavigateNext and enablement from
		/// EnableNavigateNext, so a page can show a disabled Next.
		/// </summary>
		private void InitPanel(Control wizardPanel, WizardManager.NavigateType navType)
		{
			wizardPanel.Dock = DockStyle.Fill;
			IWizardPanel currentPanel = wizardPanel as IWizardPanel;
			
			// Clearing UIRoot before adding keeps exactly one page hosted; the old page is
			// detached, not disposed.
			wizardDialog.UIRoot.Controls.Clear();
			
			wizardDialog.NavigatePrevious.Enabled = currentPanel.ShowNavigatePrevious;
			wizardDialog.NavigatePrevious.Visible = currentPanel.ShowNavigatePrevious;
			
			wizardDialog.NavigateNext.Enabled = currentPanel.EnableNavigateNext;
			wizardDialog.NavigateNext.Visible = currentPanel.ShowNavigateNext;
			
			wizardDialog.NavigateFinish.Enabled = currentPanel.ShowNavigateFinish;
			wizardDialog.NavigateFinish.Visible = currentPanel.ShowNavigateFinish;
		  
			wizardDialog.UIRoot.Controls.Add(wizardPanel);

			// The page's hook runs only after it is docked into UIRoot and the buttons are set, so
			// the page is already parented in the dialog when InitPanel or BackPanel runs.
			if ( navType == WizardManager.NavigateType.next )
				currentPanel.InitPanel();
			else if ( navType == WizardManager.NavigateType.back )
				currentPanel.BackPanel();

			// A page implementing IWizardNavigation has its NavigateName used in the title;
			// other pages use their Text. The title position is 1-based, so the first of 5 pages shows 1 of 5.
			IWizardNavigation wn = wizardPanel as IWizardNavigation;
			int index = this.Panels.IndexOf(currentPanel);
			// The title is written to UIRoot's parent control, not to UIRoot itself.
			wizardDialog.UIRoot.Parent.Text = string.Format(
				   LocalResources.GetString("WizardTitle.FormatString"),
				   wn != null ? wn.NavigateName : wizardPanel.Text,
				   index+1,
				   Panels.Count);
		}

		public void EndWizard()
		{
			// Re-enables input to the AutoCAD main window through the Win32 EnableWindow call.
			WizardManager.EnableWindow(Autodesk.AutoCAD.ApplicationServices.Core.Application.MainWindow.Handle,true);
		}
		
		private ArrayList		wizardPanels = new ArrayList();			///<summary> The data entry panels that make up the wizard </summary>
		private Hashtable		wizardPanelNameMap = new Hashtable();	///<summary> The map of named navigation panels </summary>
		/// <summary>
		/// -1 means never run; it reaches Count only when Next runs past the last page.
		/// </summary>
		private int				wizardIndex = -1;						///<summary> The current index of the Wizard List </summary>
		private bool			complete;								///<summary> Has the wizard completed </summary>
		private IWizardDialog	wizardDialog;							///<summary> The dialog for the wizard, comes with its own back, next, cancel, finish buttons </summary>
		private ExtractionManager dataExtractionManager = new ExtractionManager();	///<summary> Provides us with access to the stage listeners and the RecordData method </summary>
	}
}

using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;
using System.Reflection;

using Galtarix.KHelpFinder;

namespace Galtarix.AscentCapture.UserInterface
{
	/// <summary>
	/// A form that opens the help topic passed to its constructor when F1 is pressed. The
	/// parameterless constructor does not hook HelpRequested.
	/// </summary>
	public class HelpForm : Form
	{
		public HelpForm()
		{
		}

		public HelpForm(int nHelpID)
		{
			m_nHelpID = nHelpID;
			HelpRequested += HelpForm_HelpRequested;
		}

		/// <summary>
		/// Handler for the Helprequested event. An ShowHelpBy topic based on the m_nHelpID is start up.
		/// </summary>
		protected void HelpForm_HelpRequested(object oSender, HelpEventArgs oHelpEventArgs)
		{
			ShowHelp();
			// Marks the request as handled so it goes no further.
			oHelpEventArgs.Handled = true;
		}

		// Show help for a topic by ID
		protected void ShowHelpTopic(int nHelpTopicID)
		{
            var oHelpSystem = new KChmHlpClass();
			try
			{
				var application =string.Empty;
				var entryAssembly = Assembly.GetEntryAssembly();

				// GetEntryAssembly returns null when the process was started by unmanaged code, so
				// the main module path is used. If neither exists, an empty name is passed.
				if (entryAssembly == null)
				{
					var currentProcess = Process.GetCurrentProcess();
					if (currentProcess != null)
					{
						var mainModule = currentProcess.MainModule;
						if (mainModule != null)
						{
							application = mainModule.FileName;
						}
					}
				}
				else
				{
					application = entryAssembly.Location;
				}

			    oHelpSystem.ShowHelp(application, nHelpTopicID);
			}
			finally
			{
                // Only a COM object can be released; the help finder may be a plain .NET object.
                if (System.Runtime.InteropServices.Marshal.IsComObject(oHelpSystem))
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(oHelpSystem);
			}
		}
		
		protected void ShowHelp()
		{
			ShowHelpTopic(m_nHelpID);
		}

		private void InitializeComponent()
		{
			SuspendLayout();
			// 
			// HelpForm
			// 
			ClientSize = new Size(284, 262);
			Name = "HelpForm";
			ResumeLayout(false);
		}

		#region -- Member variables --
		private int m_nHelpID;
		#endregion
	}
}

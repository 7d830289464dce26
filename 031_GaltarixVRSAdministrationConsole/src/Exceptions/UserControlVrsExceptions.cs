using System;
using System.Drawing;
using DevExpress.XtraEditors;
using Galtarix.TrapSettings;

namespace Galtarix.VRS.Administration.Console.Exceptions
{
    /// <summary>
    /// The exceptions panel: the exception (trap) settings that an embedding program hands in.
    /// </summary>
    public class UserControlVrsExceptions : XtraUserControl
    {
        private readonly LabelControl labelSettings = new LabelControl();

        public UserControlVrsExceptions()
        {
            labelSettings.AutoSize = true;
            labelSettings.Location = new Point(8, 8);
            Controls.Add(labelSettings);
        }

        public TrapSet TrapSettings { get; set; }

        /// <summary>Set when the default scanner changed, so that its exception settings start anew.</summary>
        public bool InitExceptionData { get; set; }

        public bool OEMInstallation { get; set; }

        /// <summary>The settings belong to the program that hands them in; the panel keeps none.</summary>
        public void LoadSettings()
        {
        }

        public void SaveSettings()
        {
        }

        protected override void OnVisibleChanged(EventArgs e)
        {
            base.OnVisibleChanged(e);
            if (Visible)
            {
                labelSettings.Text = TrapSettings == null
                    ? "No exception settings were handed in: start the console from the scanner application to edit them."
                    : "Exception settings" + (InitExceptionData ? " (new default scanner: settings start anew)" : string.Empty);
            }
        }
    }
}

using System.Drawing;
using System.Windows.Forms;
using Autodesk.AutoCAD.DataExtraction;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// The last page of the wizard. Finish keeps the choices of every page in the extraction
    /// settings and writes them to the template file that the wizard holds open; the caller then
    /// extracts (ExtractionManager.Finish).
    /// </summary>
    public class FinishPanel : WizardPanelWithNavigation
    {
        private Label finishLabel;

        public FinishPanel(WizardManager wManager, string name, string previous, string next, bool finish)
            : base(wManager, name, previous, next, finish)
        {
            finishLabel = new Label();
            finishLabel.Location = new Point(12, 12);
            finishLabel.Size = new Size(520, 120);
            finishLabel.Text = LocalResources.GetString("FinishPanel.Text");
            Controls.Add(finishLabel);
        }

        public override bool TryFinish()
        {
            ExtractionManager manager = wizardManager.DataExtractionManager;
            DxExtractionSettings settings = manager.ExtractionSettings as DxExtractionSettings;
            manager.WizardData.Save(settings);
            if (manager.Stream == null)
                manager.OpenStream(manager.WizardData.BeginPanelData.DxFileName);
            settings.Save(manager.Stream);
            manager.CloseStream();
            return true;
        }
    }
}

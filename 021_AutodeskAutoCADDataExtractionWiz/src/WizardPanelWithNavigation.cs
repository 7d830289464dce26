/*
 * Adds a wizard page base whose constructor wires in its name, its previous and next targets, its
 * finish flag and its WizardManager. Cancel is always enabled for pages built this way.
 */
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// This class extends the DesignablePanelWithNavigation class to provide WizardDialog specific navigation
    /// </summary>
	public class WizardPanelWithNavigation : DesignablePanelWithNavigation
    {
        protected string description;

        public WizardPanelWithNavigation() : base()
        {
        }

        /// <summary>
        /// Passing null for previous or next hides that button, because ShowNavigatePrevious and
        /// ShowNavigateNext test those fields for null.
        /// </summary>
        public WizardPanelWithNavigation(WizardManager wManager, string name, string previous, string next, bool finish) : base()
        {
            pageName = name;
            nextPanel = next;
            previousPanel = previous;
            // cancel has no property setter, so this constructor is the only place shown that
            // turns it on.
            cancel = true;
            this.finish = finish;
            wizardManager = wManager;
        }

        private void InitializeComponent()
        {
        }
	}
}

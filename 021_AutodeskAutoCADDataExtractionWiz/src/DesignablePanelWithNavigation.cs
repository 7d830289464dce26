using System.ComponentModel;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
	/// This class extends the Designable panel in order to provide named navigation
	/// services between pages of a Wizard-style dialog
	/// </summary>
	public class DesignablePanelWithNavigation : DesignablePanel, IWizardNavigation
	{
        protected string pageName;
        protected string nextPanel;
        protected string previousPanel;
        public WizardManager wizardManager;

        public DesignablePanelWithNavigation()
            : base()
        {
        }

        /// <summary>
        /// The defaults accept every navigation request; override one to add checks for that
        /// button.
        /// </summary>
        public virtual bool TryNext()
        {
            return true;
        }

        public virtual bool TryPrevious()
        {
            return true;
        }

        public virtual bool TryCancel()
        {
            return true;
        }

        public virtual bool TryFinish()
        {
            return true;
        }

        [Browsable(false)]
        public virtual bool SupportNamedNavigation
        {
            // Setting either target name, even to an empty string, turns named navigation on. Only
            // null counts as unset.
            get { return ((nextPanel != null) || (previousPanel != null)); }
        }

        [Browsable(false)]
        public virtual string NavigateName
        {
            get { return pageName; }
        }

        [Browsable(false)]
        public virtual string NavigatePreviousTarget
        {
            get { return previousPanel; }
        }

        [Browsable(false)]
        public virtual string NavigateNextTarget
        {
            get { return nextPanel; }
        }

        /// <summary>
        /// Here the button flags come only from the target names, not from the previous and next
        /// fields, so those fields have no effect in this class.
        /// </summary>
        [Browsable(false)]
        public override bool ShowNavigatePrevious
        {
            // if there is a previous panel, then we can navigate to it
            get { return (previousPanel != null); }
        }

        [Browsable(false)]
        public override bool ShowNavigateNext
        {
            // if there is a next panel, then we can navigate to it
            get { return (nextPanel != null); }
        }

        // we are overriding the NavigatePrevious and NavigateNext properties
        // We don't want a person to attempt to settings these
        // NavigatePrevious and NavigateNext.
        [Browsable(false)]
        public override bool NavigatePrevious
        {
            // The setter ignores its value, so the designer cannot contradict the target names;
            // set PreviousTargetName or NextTargetName instead.
            get { return ShowNavigatePrevious; }
            set { ; }
        }

        [Browsable(false)]
        public override bool NavigateNext
        {
            get { return ShowNavigateNext; }
            set { ; }
        }

        [Browsable(true), Category("Wizard"), Description("Sets the name of this wizard panel for navigation purposes.  Each panel" +
        "within a WizardController must have a unique name.")]
        public virtual string PanelName
        {
            get { return pageName; }
            set { pageName = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Sets the name of the next panel in the series.  This property, if set, enables" +
        "the SupportNamedNavigation feature and the display of the Next button within" +
        "a WizardDialog")]
        public virtual string NextTargetName
        {
            // Changing a target name immediately changes ShowNavigateNext or ShowNavigatePrevious
            // and SupportNamedNavigation.
            get { return nextPanel; }
            set { nextPanel = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Sets the name of the previous panel in the series.  This property, if set, enables" +
        "the SupportNamedNavigation feature and the display of the Previous button within" +
        "a WizardDialog")]
        public virtual string PreviousTargetName
        {
            get { return previousPanel; }
            set { previousPanel = value; }
        }
	}
}

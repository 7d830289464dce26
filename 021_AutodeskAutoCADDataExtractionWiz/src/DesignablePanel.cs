using System.ComponentModel;
using System.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	/// <summary>
    /// DesignablePanel is a UserControl that implements the IWizardPanel interface.  
    /// This allows it to provide all the necessary properties to be displayed as a Wizard page.  
    /// It also provides the interfaces for navigation between the 
    /// panels and the wizard container.
	/// </summary>
	public class DesignablePanel : UserControl, IWizardPanel
    {
        /// <summary>
        /// All four flags default to false, so a panel shows no buttons until these flags are set
        /// or the Show* getters are overridden.
        /// </summary>
        protected bool previous;
        protected bool next;
        protected bool cancel;
        protected bool finish;

        public DesignablePanel()
            : base()
        {
        }

        [Browsable(false)]
        public virtual bool ShowNavigatePrevious
        {
            get { return previous; }
        } 

        [Browsable(false)]
        public virtual bool ShowNavigateNext
        {
            get { return next; }
        }

        /// <summary>
        /// Cancel has no designer setter; only code in this class or a subclass can turn it on.
        /// </summary>
        [Browsable(false)]
        public virtual bool ShowNavigateCancel
        {
            get { return cancel; }
        }

        [Browsable(false)]
        public virtual bool ShowNavigateFinish
        {
            get { return finish; }
        }

        /// <summary>
        /// Returns whether the Next button is enabled.
        /// This would be overridden in case each Panel requires the next button
        /// to be enabled only under certain conditions for example when having
        /// input controls a options the next button should be enabled when
        /// a user makes a selection in one of the Text or ListBoxes.
        /// </summary>
        [Browsable(false)]
        public virtual bool EnableNavigateNext
        {
            // The default lets Next proceed on every panel. Override it to gate Next on user
            // input.
            get { return true; }
        }

        [Browsable(true), Category("Wizard"), Description("Determines if the Previous button is activated when this panel is displayed")]
        public virtual bool NavigatePrevious
        {
            get { return previous; }
            set { previous = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Determines if the Next button is activated when this panel is displayed")]
        public virtual bool NavigateNext
        {
            get { return next; }
            set { next = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Determines if the Finish button is activated when this panel is displayed")]
        public virtual bool NavigateFinish
        {
            get { return finish; }
            set { finish = value; }
        }

        /// <summary>
        /// These empty hooks let a panel do work when it is shown or left backwards. The base
        /// version does nothing.
        /// </summary>
        public virtual void InitPanel() {}

        public virtual void BackPanel() {}
	}
}

/*
 * Builds the wizard's dialog frame: a panel that hosts the wizard pages, plus Previous, Next,
 * Finish and Cancel buttons. Each control has two properties that read the same field: a read-only
 * one hidden from the designer, and a settable one in the "Wizard" category. Because they share
 * the field, replacing a button through a settable property also changes what its read-only twin
 * returns. Finish closes the form with OK and Cancel with Cancel. Escape maps to Cancel, and F1
 * opens help.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
    /// <summary>
    /// This class provides the main interface container for Wizard-style interfaces.  It will manage
    /// the Wizard panels, that will be inserted into the UIRootPanel, and respond to their requests for
    /// navigation.
    /// </summary>
    public class WizardBase : Form, IWizardDialog
    {
        private System.Windows.Forms.Button previousButton;
        private System.Windows.Forms.Button nextButton;
        private System.Windows.Forms.Button finishButton;
        private System.Windows.Forms.Button cancelWizardButton;
        private ImageList imageList1;
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.GroupBox separatorLineGroupBox;
        /// <summary>
        /// Container that receives the page panels.
        /// </summary>
        private System.Windows.Forms.Panel uiRootPanel;

        /// <summary>
        /// The read-only accessors are hidden from the designer, so only the settable variants
        /// below show in the property grid.
        /// </summary>
        [Browsable(false)]
        public virtual System.Windows.Forms.Button NavigatePrevious
        {
            get { return previousButton; }
        }

        [Browsable(false)]
        public virtual System.Windows.Forms.Button NavigateNext
        {
            get { return nextButton; }
        }

        [Browsable(false)]
        public virtual System.Windows.Forms.Button NavigateCancel
        {
            get { return cancelWizardButton; }
        }

        [Browsable(false)]
        public virtual System.Windows.Forms.Button NavigateFinish
        {
            get { return finishButton; }
        }

        [Browsable(false)]
        public virtual System.Windows.Forms.Panel UIRoot
        {
            get { return uiRootPanel; }
        }

        /// <summary>
        /// The setter only swaps the field. It does not add the new button to Controls and does not
        /// rewire DialogResult.
        /// </summary>
        [Browsable(true), Category("Wizard"), Description("Sets the Button used for previous panel navigation")]
        public virtual System.Windows.Forms.Button NavigatePreviousButton
        {
            get { return previousButton; }
            set { previousButton = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Set the Button used for next panel navigation")]
        public virtual System.Windows.Forms.Button NavigateNextButton
        {
            get {return nextButton;}
            set { nextButton = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Set the Button used to cancel the wizard")]
        public virtual System.Windows.Forms.Button NavigateCancelButton
        {
            get { return cancelWizardButton; }
            set { cancelWizardButton = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Set the Button used to shut the dialog down")]
        public virtual System.Windows.Forms.Button NavigateFinishButton
        {
            get { return finishButton; }
            set { finishButton = value; }
        }

        [Browsable(true), Category("Wizard"), Description("Sets the Button where all panels will be displayed")]
        public virtual System.Windows.Forms.Panel UIRootControl
        {
            get { return uiRootPanel; }
            set { uiRootPanel = value; }
        }

        /// <summary>
        /// imageList1 exists only after InitializeComponent runs, so the scaling call on it must
        /// come after.
        /// </summary>
        public WizardBase()
        {
            // Required for Windows Form Designer support
            InitializeComponent();

            imageList1.EnableAutoScale(this);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // imageList1 was created with this.components as its container, so disposing
            // components also disposes the image list.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Standard scaling runs first; then OnScaleControl gets the same factor for any further
        /// adjustment.
        /// </summary>
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            this.OnScaleControl(factor);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WizardBase));
            this.nextButton = new System.Windows.Forms.Button();
            this.previousButton = new System.Windows.Forms.Button();
            this.finishButton = new System.Windows.Forms.Button();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.uiRootPanel = new System.Windows.Forms.Panel();
            this.separatorLineGroupBox = new System.Windows.Forms.GroupBox();
            this.cancelWizardButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // nextButton
            // 
            resources.ApplyResources(this.nextButton, "nextButton");
            this.nextButton.Name = "nextButton";
            // 
            // previousButton
            // 
            resources.ApplyResources(this.previousButton, "previousButton");
            this.previousButton.Name = "previousButton";
            // 
            // finishButton
            // 
            resources.ApplyResources(this.finishButton, "finishButton");
            this.finishButton.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.finishButton.Name = "finishButton";
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.White;
            this.imageList1.Images.SetKeyName(0, "");
            this.imageList1.Images.SetKeyName(1, "");
            this.imageList1.Images.SetKeyName(2, "");
            this.imageList1.Images.SetKeyName(3, "");
            this.imageList1.Images.SetKeyName(4, "");
            this.imageList1.Images.SetKeyName(5, "");
            this.imageList1.Images.SetKeyName(6, "");
            this.imageList1.Images.SetKeyName(7, "");
            this.imageList1.Images.SetKeyName(8, "");
            // 
            // uiRootPanel
            // 
            resources.ApplyResources(this.uiRootPanel, "uiRootPanel");
            this.uiRootPanel.Name = "uiRootPanel";
            // 
            // separatorLineGroupBox
            // 
            resources.ApplyResources(this.separatorLineGroupBox, "separatorLineGroupBox");
            this.separatorLineGroupBox.Name = "separatorLineGroupBox";
            this.separatorLineGroupBox.TabStop = false;
            // 
            // cancelWizardButton
            // 
            resources.ApplyResources(this.cancelWizardButton, "cancelWizardButton");
            this.cancelWizardButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cancelWizardButton.Name = "cancelWizardButton";
            // 
            // WizardBase
            // 
            resources.ApplyResources(this, "$this");
            this.CancelButton = this.cancelWizardButton;
            this.Controls.Add(this.separatorLineGroupBox);
            this.Controls.Add(this.cancelWizardButton);
            this.Controls.Add(this.nextButton);
            this.Controls.Add(this.previousButton);
            this.Controls.Add(this.finishButton);
            this.Controls.Add(this.uiRootPanel);
            this.KeyPreview = true;
            this.MinimizeBox = false;
            this.Name = "WizardBase";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.EnableDefaultAutoScale(AutoScaleMode.Dpi, true);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.WizardBase_KeyDown);
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// KeyPreview is set to true, so the form sees F1 before the focused child control does,
        /// whichever page has focus.
        /// </summary>
        private void WizardBase_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.F1)
            {
                Autodesk.AutoCAD.ApplicationServices.Application.InvokeHelp(null, "DataExtractionDialog");
            }
        }
    }
}

/*
 * A dialog that shows how many objects interfere and lets the user step through each interference
 * set held by an InterfereApplication, highlighting the set and, if chosen, zooming to it. The
 * form keeps no data of its own: UpdateControls fills the labels from thisApp's selection sets and
 * InterferenceSets. Next and Back move currentIndex and call UnHighlightCurrentSet and
 * IdentifyInterference. The zoom, pan and orbit buttons hand the editor to an interactive view
 * command. currentIndex is the only navigation state, and values outside 0..Count-1 mean no set is
 * highlighted. When the dialog closes with OK, both check boxes are written back to thisApp.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Imaging;
using System.Resources;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.Windows;

using Autodesk.AutoCAD.Internal.Forms;


namespace Autodesk.AutoCAD.Interfere
{
	/// <summary>
	/// This class defines the Interference Checking Dialog.
	/// </summary>
	internal class InterfereForm : Form
	{
        // Help topic ids
        private const string HIDC_INTERFERE_ZOOM_BUTTON = "HIDC_INTERFERE_ZOOM_BUTTON";
        private const string HIDC_INTERFERE_PAN_BUTTON = "HIDC_INTERFERE_PAN_BUTTON";
        private const string HIDC_INTERFERE_ORBIT_BUTTON = "HIDC_INTERFERE_ORBIT_BUTTON";
        private const string HIDC_INTERFERE_HELP_BUTTON = "HIDC_INTERFERE_HELP_BUTTON";
        private const string HIDC_INTERFERE_NEXT_BUTTON = "HIDC_INTERFERE_NEXT_BUTTON";
        private const string HIDC_INTERFERE_CLOSE_BUTTON = "HIDC_INTERFERE_CLOSE_BUTTON";
        private const string HIDC_INTERFERE_BACK_BUTTON = "HIDC_INTERFERE_BACK_BUTTON";
        private const string HIDC_INTERFERE_ERASEONCLOSE_CHKBOX = "HIDC_INTERFERE_ERASEONCLOSE_CHKBOX";
        private const string HIDC_INTERFERE_FIRSTCOUNT_TEXTBOX = "HIDC_INTERFERE_FIRSTCOUNT_TEXTBOX";
        private const string HIDC_INTERFERE_RESULTSCOUNT_TEXTBOX = "HIDC_INTERFERE_RESULTSCOUNT_TEXTBOX";
        private const string HIDC_INTERFERE_SECONDCOUNT_TEXTBOX = "HIDC_INTERFERE_SECONDCOUNT_TEXTBOX";
        private const string HIDC_INTERFERE_COMPAREDOBJECTS_GROUPBOX = "HIDC_INTERFERE_COMPAREDOBJECTS_GROUPBOX";
        private const string HIDC_INTERFERE_OBJECTSCOMPARED_LABEL = "HIDC_INTERFERE_OBJECTSCOMPARED_LABEL";
        private const string HIDC_INTERFERE_ZOOM_CHECKBOX = "HIDC_INTERFERE_ZOOM_CHECKBOX";

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel panelContainerAll;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Panel panelLeft;
        private System.Windows.Forms.GroupBox comparedObjectsGroupBox;
        private System.Windows.Forms.Label labelResults;
        private System.Windows.Forms.Label labelSecondSet;
        private System.Windows.Forms.Label labelFirstSet;
        private System.Windows.Forms.Panel panelRight;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label labelCurrentIndex;
        private System.Windows.Forms.Button btNext;
        private System.Windows.Forms.Button btBack;
        private System.Windows.Forms.Button buttonPan;
        private System.Windows.Forms.Button buttonOrbit;
        private System.Windows.Forms.Button buttonZoom;
        /// <summary>
        /// The source of every count, interference set and highlight call; it is set once in the
        /// constructor and only read by the handlers.
        /// </summary>
        private InterfereApplication thisApp;
        private Autodesk.AutoCAD.Internal.Forms.HelpProvider interfereHelpProvider;
        private System.Windows.Forms.Panel panelTop;
        private System.Windows.Forms.Label objectsComparedLabel;
        private System.Windows.Forms.Panel panelBottom;
        private System.Windows.Forms.CheckBox chkEraseOnClose;
        private System.Windows.Forms.Label labelResultsCount;
        private System.Windows.Forms.Label labelSecondCount;
        private System.Windows.Forms.CheckBox zoomCheckBox;
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.Button btClose;
        private System.Windows.Forms.Label labelFirstCount;
        /// <summary>
        /// Starts at -2, meaning nothing has been shown yet. Next from -2 gives -1, which is pulled
        /// up to 0. Back from -2 gives -3, which is pulled to the last set. Neither press hits the
        /// -1 that starts the zoom-to-all overview.
        /// </summary>
        private int currentIndex = -2;

		internal InterfereForm(InterfereApplication theApp)
		{
			thisApp = theApp;

			// Must run before the help registrations below, because the control fields are null
			// until InitializeComponent creates them.
			InitializeComponent();

            // Initialize HelpProvider
            interfereHelpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
            interfereHelpProvider.HelpPrefix = "INTF";
            interfereHelpProvider.HelpTopic = "InterferenceCheckingDialog";

            // HelpTopics
            interfereHelpProvider.Add(buttonZoom, HIDC_INTERFERE_ZOOM_BUTTON);
            interfereHelpProvider.Add(buttonPan, HIDC_INTERFERE_PAN_BUTTON);
            interfereHelpProvider.Add(buttonOrbit, HIDC_INTERFERE_ORBIT_BUTTON);
            interfereHelpProvider.Add(btNext, HIDC_INTERFERE_NEXT_BUTTON);
            interfereHelpProvider.Add(btBack, HIDC_INTERFERE_BACK_BUTTON);
            interfereHelpProvider.Add(btClose, HIDC_INTERFERE_CLOSE_BUTTON);
            interfereHelpProvider.Add(btnHelp, HIDC_INTERFERE_HELP_BUTTON);
            interfereHelpProvider.Add(chkEraseOnClose, HIDC_INTERFERE_ERASEONCLOSE_CHKBOX);
            interfereHelpProvider.Add(labelFirstCount, HIDC_INTERFERE_FIRSTCOUNT_TEXTBOX);
            interfereHelpProvider.Add(labelSecondCount, HIDC_INTERFERE_SECONDCOUNT_TEXTBOX);
            interfereHelpProvider.Add(labelResultsCount, HIDC_INTERFERE_RESULTSCOUNT_TEXTBOX);
            interfereHelpProvider.Add(comparedObjectsGroupBox, HIDC_INTERFERE_COMPAREDOBJECTS_GROUPBOX);
            interfereHelpProvider.Add(objectsComparedLabel, HIDC_INTERFERE_OBJECTSCOMPARED_LABEL);
            interfereHelpProvider.Add(zoomCheckBox, HIDC_INTERFERE_ZOOM_CHECKBOX);

            // Set LocaleSpecific TooTips
            ComponentResourceManager resources = new ComponentResourceManager(typeof(InterfereForm));
            // Tooltip text comes from the form's localized resources, so it follows the UI culture
            // like the designer-applied captions.
            interfereHelpProvider.SetToolTip(buttonPan, resources.GetString("buttonPan.ToolTip"));
            interfereHelpProvider.SetToolTip(buttonOrbit, resources.GetString("buttonOrbit.ToolTip"));
            interfereHelpProvider.SetToolTip(buttonZoom, resources.GetString("buttonZoom.ToolTip"));
        } // end of method

        /// <summary>
        /// dispose method that's called when app is closing.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            // components owns the designer-created ImageList, so it is disposed only on an
            // explicit Dispose call.
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        } // end of method

        /// <summary>
        /// This method updates all the visible controls on the dialog.
        /// </summary>
        /// <param name="SelectionSetOneCount">the count of objects in the
        /// first SelectionSet</param>
        /// <param name="SelectionSetTwoCount">the count of objects in the
        /// second SelectionSet</param>
        ///<remarks>initial settings also initialized here</remarks>
        internal void UpdateControls(int SelectionSetOneCount, int SelectionSetTwoCount)
        {
            // These counts are the ids in each selection set that take part in some interference,
            // not the raw set sizes passed in; the parameters feed only the compared-objects
            // sentence.
            labelFirstCount.Text = thisApp.CountInterferingIdsInSet(thisApp.FirstSelectionSet).ToString();
            labelSecondCount.Text = thisApp.CountInterferingIdsInSet(thisApp.SecondSelectionSet).ToString();

            labelResultsCount.Text = thisApp.InterferenceSets.Count.ToString();

            objectsComparedLabel.Text = Util.ObjectsComparedString(SelectionSetOneCount,
                SelectionSetTwoCount);

            // No set is selected when the dialog opens, so the position label stays hidden until
            // Next or Back is pressed.
            labelCurrentIndex.Hide();

            // Replaces the designer default of checked with the setting remembered in the
            // application.
            zoomCheckBox.Checked = thisApp.GuiZoom;

        } // end of method

        /// <summary>
        /// Clean up on closing
        /// </summary>
        /// <param name="e"></param>
        protected override void OnClosed(EventArgs e)
        {
            // Only the OK path saves the check box states; that path is the Close button or Enter
            // through AcceptButton. Escape clicks the dummy cancel button, which is CancelButton,
            // and leaves the application settings unchanged.
            if (this.DialogResult == DialogResult.OK)
            {
                thisApp.EraseInterferenceObjects = chkEraseOnClose.Checked;
                thisApp.GuiZoom = zoomCheckBox.Checked;
            }

            // Removes any highlight still on the drawing. The range check skips -2, -1 and Count,
            // where no set is highlighted.
            if (currentIndex >= 0 && currentIndex < thisApp.InterferenceSets.Count)
            {
                thisApp.UnHighlightCurrentSet(currentIndex);
            }

            base.OnClosed(e);
        }

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(InterfereForm));
            this.panelContainerAll = new System.Windows.Forms.Panel();
            this.btnHelp = new System.Windows.Forms.Button();
            this.btClose = new System.Windows.Forms.Button();
            this.panelBottom = new System.Windows.Forms.Panel();
            this.chkEraseOnClose = new System.Windows.Forms.CheckBox();
            this.panelTop = new System.Windows.Forms.Panel();
            this.objectsComparedLabel = new System.Windows.Forms.Label();
            this.panelRight = new System.Windows.Forms.Panel();
            this.buttonPan = new System.Windows.Forms.Button();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.buttonOrbit = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.zoomCheckBox = new System.Windows.Forms.CheckBox();
            this.labelCurrentIndex = new System.Windows.Forms.Label();
            this.btNext = new System.Windows.Forms.Button();
            this.btBack = new System.Windows.Forms.Button();
            this.buttonZoom = new System.Windows.Forms.Button();
            this.panelLeft = new System.Windows.Forms.Panel();
            this.comparedObjectsGroupBox = new System.Windows.Forms.GroupBox();
            this.labelFirstCount = new System.Windows.Forms.Label();
            this.labelSecondCount = new System.Windows.Forms.Label();
            this.labelResultsCount = new System.Windows.Forms.Label();
            this.labelResults = new System.Windows.Forms.Label();
            this.labelSecondSet = new System.Windows.Forms.Label();
            this.labelFirstSet = new System.Windows.Forms.Label();
            Button btnDummyCancel = new System.Windows.Forms.Button();

            this.panelContainerAll.SuspendLayout();
            this.panelBottom.SuspendLayout();
            this.panelTop.SuspendLayout();
            this.panelRight.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.panelLeft.SuspendLayout();
            this.comparedObjectsGroupBox.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnDummyCancel
            // 
            btnDummyCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            btnDummyCancel.ForeColor = System.Drawing.Color.Transparent;
            btnDummyCancel.BackColor = System.Drawing.Color.Transparent;
            resources.ApplyResources(btnDummyCancel, "btnDummyCancel");
            btnDummyCancel.Name = "btnDummyCancel";
            btnDummyCancel.TabStop = false;
            btnDummyCancel.UseVisualStyleBackColor = false;
            // 
            // panelContainerAll
            // 
            resources.ApplyResources(this.panelContainerAll, "panelContainerAll");
            this.panelContainerAll.Controls.Add(btnDummyCancel);
            this.panelContainerAll.Controls.Add(this.btnHelp);
            this.panelContainerAll.Controls.Add(this.btClose);
            this.panelContainerAll.Controls.Add(this.panelBottom);
            this.panelContainerAll.Controls.Add(this.panelTop);
            this.panelContainerAll.Controls.Add(this.panelRight);
            this.panelContainerAll.Controls.Add(this.panelLeft);
            this.panelContainerAll.Name = "panelContainerAll";
            // 
            // btnHelp
            // 
            resources.ApplyResources(this.btnHelp, "btnHelp");
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // btClose
            // 
            this.btClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.btClose, "btClose");
            this.btClose.Name = "btClose";
            // 
            // panelBottom
            // 
            resources.ApplyResources(this.panelBottom, "panelBottom");
            this.panelBottom.Controls.Add(this.chkEraseOnClose);
            this.panelBottom.Name = "panelBottom";
            // 
            // chkEraseOnClose
            // 
            resources.ApplyResources(this.chkEraseOnClose, "chkEraseOnClose");
            this.chkEraseOnClose.Checked = true;
            this.chkEraseOnClose.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkEraseOnClose.Name = "chkEraseOnClose";
            // 
            // panelTop
            // 
            this.panelTop.Controls.Add(this.objectsComparedLabel);
            resources.ApplyResources(this.panelTop, "panelTop");
            this.panelTop.Name = "panelTop";
            // 
            // objectsComparedLabel
            // 
            resources.ApplyResources(this.objectsComparedLabel, "objectsComparedLabel");
            this.objectsComparedLabel.Name = "objectsComparedLabel";
            // 
            // panelRight
            // 
            resources.ApplyResources(this.panelRight, "panelRight");
            this.panelRight.Controls.Add(this.buttonPan);
            this.panelRight.Controls.Add(this.buttonOrbit);
            this.panelRight.Controls.Add(this.groupBox1);
            this.panelRight.Controls.Add(this.buttonZoom);
            this.panelRight.Name = "panelRight";
            // 
            // buttonPan
            // 
            resources.ApplyResources(this.buttonPan, "buttonPan");
            this.buttonPan.Name = "buttonPan";
            this.buttonPan.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcInterfere;component/Resources/Images/3DPAN.tif"));
            this.buttonPan.Click += new System.EventHandler(this.buttonPan_Click);
            // 
            // buttonOrbit
            // 
            resources.ApplyResources(this.buttonOrbit, "buttonOrbit");
            this.buttonOrbit.Name = "buttonOrbit";
            this.buttonOrbit.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcInterfere;component/Resources/Images/3DORBIT.tif"));
            this.buttonOrbit.Click += new System.EventHandler(this.buttonOrbit_Click);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.zoomCheckBox);
            this.groupBox1.Controls.Add(this.labelCurrentIndex);
            this.groupBox1.Controls.Add(this.btNext);
            this.groupBox1.Controls.Add(this.btBack);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // zoomCheckBox
            // 
            this.zoomCheckBox.Checked = true;
            this.zoomCheckBox.CheckState = System.Windows.Forms.CheckState.Checked;
            resources.ApplyResources(this.zoomCheckBox, "zoomCheckBox");
            this.zoomCheckBox.Name = "zoomCheckBox";
            this.zoomCheckBox.UseVisualStyleBackColor = true;
            // 
            // labelCurrentIndex
            // 
            resources.ApplyResources(this.labelCurrentIndex, "labelCurrentIndex");
            this.labelCurrentIndex.Name = "labelCurrentIndex";
            // 
            // btNext
            // 
            resources.ApplyResources(this.btNext, "btNext");
            this.btNext.Name = "btNext";
            this.btNext.Click += new System.EventHandler(this.btNext_Click);
            // 
            // btBack
            // 
            resources.ApplyResources(this.btBack, "btBack");
            this.btBack.Name = "btBack";
            this.btBack.Click += new System.EventHandler(this.btBack_Click);
            // 
            // buttonZoom
            // 
            resources.ApplyResources(this.buttonZoom, "buttonZoom");
            this.buttonZoom.Name = "buttonZoom";
            this.buttonZoom.Image = Autodesk.Windows.Forms.AdaptiveImage.Bitmap(new Uri("pack://application:,,,/AcInterfere;component/Resources/Images/3DZOOM.tif"));
            this.buttonZoom.Click += new System.EventHandler(this.buttonZoom_Click);
            // 
            // panelLeft
            // 
            this.panelLeft.Controls.Add(this.comparedObjectsGroupBox);
            resources.ApplyResources(this.panelLeft, "panelLeft");
            this.panelLeft.Name = "panelLeft";
            // 
            // comparedObjectsGroupBox
            // 
            resources.ApplyResources(this.comparedObjectsGroupBox, "comparedObjectsGroupBox");
            this.comparedObjectsGroupBox.Controls.Add(this.labelFirstCount);
            this.comparedObjectsGroupBox.Controls.Add(this.labelSecondCount);
            this.comparedObjectsGroupBox.Controls.Add(this.labelResultsCount);
            this.comparedObjectsGroupBox.Controls.Add(this.labelResults);
            this.comparedObjectsGroupBox.Controls.Add(this.labelSecondSet);
            this.comparedObjectsGroupBox.Controls.Add(this.labelFirstSet);
            this.comparedObjectsGroupBox.Name = "comparedObjectsGroupBox";
            this.comparedObjectsGroupBox.TabStop = false;
            // 
            // labelFirstCount
            // 
            resources.ApplyResources(this.labelFirstCount, "labelFirstCount");
            this.labelFirstCount.Name = "labelFirstCount";
            // 
            // labelSecondCount
            // 
            resources.ApplyResources(this.labelSecondCount, "labelSecondCount");
            this.labelSecondCount.Name = "labelSecondCount";
            // 
            // labelResultsCount
            // 
            resources.ApplyResources(this.labelResultsCount, "labelResultsCount");
            this.labelResultsCount.Name = "labelResultsCount";
            // 
            // labelResults
            // 
            resources.ApplyResources(this.labelResults, "labelResults");
            this.labelResults.BackColor = System.Drawing.SystemColors.Control;
            this.labelResults.Name = "labelResults";
            // 
            // labelSecondSet
            // 
            resources.ApplyResources(this.labelSecondSet, "labelSecondSet");
            this.labelSecondSet.BackColor = System.Drawing.SystemColors.Control;
            this.labelSecondSet.Name = "labelSecondSet";
            // 
            // labelFirstSet
            // 
            resources.ApplyResources(this.labelFirstSet, "labelFirstSet");
            this.labelFirstSet.BackColor = System.Drawing.SystemColors.Control;
            this.labelFirstSet.Name = "labelFirstSet";
            // 
            // InterfereForm
            // 
            this.AcceptButton = this.btClose;
            resources.ApplyResources(this, "$this");
            this.CancelButton = btnDummyCancel;
            this.Controls.Add(this.panelContainerAll);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "InterfereForm";
            this.ShowInTaskbar = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            Autodesk.Windows.Forms.FormExtensions.EnableDefaultAutoScale(this, AutoScaleMode.Dpi, true);
            this.panelContainerAll.ResumeLayout(false);
            this.panelBottom.ResumeLayout(false);
            this.panelTop.ResumeLayout(false);
            this.panelTop.PerformLayout();
            this.panelRight.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.panelLeft.ResumeLayout(false);
            this.comparedObjectsGroupBox.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

        private void btNext_Click(object sender, System.EventArgs e)
        {
            // Only an index inside 0..Count-1 has a highlighted set to clear.
            if (currentIndex >= 0 && currentIndex < thisApp.InterferenceSets.Count)
            {
                thisApp.UnHighlightCurrentSet(currentIndex);
            }

            // With 3 sets, presses go 0, 1, 2. The next press reaches 3, which equals Count and
            // becomes the overview if zoom is checked; otherwise it wraps to 0.
            currentIndex++;

            // With zoom checked, stepping past the last set zooms to every interfering object with
            // no set highlighted. With zoom unchecked, this branch is skipped and
            // forceIndexInRange wraps the index to 0.
            if (currentIndex == thisApp.InterferenceSets.Count && zoomCheckBox.Checked == true)
            {
                thisApp.ZoomToAllInterferingObjectExtents();

                currentIndex = -1; 	// text is not shown, 
				                    // next press will cause 0, 
									// prev press will cause total-1

                labelCurrentIndex.Hide();
            }
            else
            {
                // if the index is out of range, selection index resets to
                // the beginning of the list
                forceIndexInRange(0);

                labelCurrentIndex.Show();

                // highlight arg - false for highlight mode off
                thisApp.IdentifyInterference(currentIndex, thisApp.HighlightPairs, zoomCheckBox.Checked);

                // The label is 1-based: index 0 of 3 sets is shown as 1 of 3, using the localized
                // IDS_INTERFERE_CURZOOM_IDX format.
                labelCurrentIndex.Text = string.Format(
                    LocalResources.GetString("IDS_INTERFERE_CURZOOM_IDX"),
                    currentIndex + 1, 
                    thisApp.InterferenceSets.Count);
            }
        } // end of method

        private void btBack_Click(object sender, System.EventArgs e)
        {
            if (currentIndex >= 0 && currentIndex < thisApp.InterferenceSets.Count)
            {
                thisApp.UnHighlightCurrentSet(currentIndex);
            }

            // With 3 sets, Back from 0 gives -1, which becomes the overview if zoom is checked.
            // Otherwise it wraps to 2. Back from the overview value 3 gives 2.
            currentIndex--;

            // Only exactly -1 starts the overview, so Back from the initial -2 goes to -3 and is
            // pulled to the last set instead.
            if (currentIndex == -1 && zoomCheckBox.Checked == true)
            {
                thisApp.ZoomToAllInterferingObjectExtents();

                currentIndex = thisApp.InterferenceSets.Count;   // text is not shown, 
				                                                // next press will cause 0,
				                                                // prev press will cause total-1

                labelCurrentIndex.Hide();
            }
            else
            {
                // if the index is out of range, selection index resets to
                // the end of the list
                forceIndexInRange(thisApp.InterferenceSets.Count - 1);

                labelCurrentIndex.Show();

                // highlight arg - false for highlight mode off
                thisApp.IdentifyInterference(currentIndex, thisApp.HighlightPairs, zoomCheckBox.Checked);

                labelCurrentIndex.Text = string.Format(
                    LocalResources.GetString("IDS_INTERFERE_CURZOOM_IDX"),
                    currentIndex + 1,
                    thisApp.InterferenceSets.Count);

            }
        } // end of method



        /// <summary>
        /// After the standard WinForms scaling, passes the same factor to
        /// ContainerExtensions.OnScaleControl on every scaling pass.
        /// </summary>
        protected override void ScaleControl(SizeF factor,
             BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            Autodesk.Windows.Forms.ContainerExtensions.OnScaleControl(this, factor);
        }

        /// <summary>
        /// Changes currentIndex only when it lies outside 0..Count-1, and a defaultValue that is
        /// itself out of range falls back to 0. Example: with Count 3, index -3 and default 2, the
        /// result is 2; with Count 3, index 4 and default 0, the result is 0.
        /// </summary>
        private void forceIndexInRange(int defaultValue)
        {
            if (currentIndex < 0 || currentIndex >= thisApp.InterferenceSets.Count)
            {
                if (defaultValue < 0 || defaultValue >= thisApp.InterferenceSets.Count)
                {
                    currentIndex = 0;
                }
                else
                {
                    currentIndex = defaultValue;
                }
            }
        } // end of method

        /// <summary>
        /// Clears the current highlight before the interactive zoom but keeps currentIndex, so the
        /// next Next or Back continues from the same position.
        /// </summary>
        private void buttonZoom_Click(object sender, System.EventArgs e)
        {
            if (currentIndex >= 0 && currentIndex < thisApp.InterferenceSets.Count)
            {
                thisApp.UnHighlightCurrentSet(currentIndex);
            }

            // The using block scopes the user interaction around the command, ending it when
            // Utils.Zoom returns or throws.
            using (EditorExtension.StartUserInteraction(
                Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor,this))
            {
                Utils.Zoom();  // modal command
            }
        } // end of method

        private void buttonPan_Click(object sender, System.EventArgs e)
        {
            if (currentIndex >= 0 && currentIndex < thisApp.InterferenceSets.Count)
            {
                thisApp.UnHighlightCurrentSet(currentIndex);
            }

            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            // Redraws the screen before the interaction starts, so the removed highlight is gone
            // when panning begins.
            ed.UpdateScreen();    // bug fix 102960, 102962
            using (EditorExtension.StartUserInteraction(ed,this))
            {
                Utils.Pan();  // modal command
            }
        } // end of method

        private void buttonOrbit_Click(object sender, System.EventArgs e)
        {
            if (currentIndex >= 0 && currentIndex < thisApp.InterferenceSets.Count)
            {
                thisApp.UnHighlightCurrentSet(currentIndex);
            }

            Editor ed = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;

            using (EditorExtension.StartUserInteraction(ed,this))
            {
                // Unlike zoom and pan, orbit hides the dialog inside the interaction, then redraws
                // the screen before starting the command.
                Hide();
                ed.UpdateScreen();    // bug fix 102960, 102962
                Utils.Orbit();  // modal command
            }
        } // end of method

        /// <summary>
        /// Open the help system to the accurate page
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnHelp_Click(object sender, EventArgs e)
        {
            // Opens the dialog-level topic, the same one set as HelpTopic in the constructor;
            // per-control help uses the ids registered there.
            interfereHelpProvider.InvokeHelp("InterferenceCheckingDialog");
        } // end of method

    } // end of class
} // end of namespace

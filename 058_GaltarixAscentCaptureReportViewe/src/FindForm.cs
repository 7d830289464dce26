/*
 * A find dialog that collects search text and raises FindEvent to its subscribers when Find Next
 * is clicked. The text travels in a FindEventArgs that the handlers share. A handler reports a
 * match by setting Found, and if Found is still false afterwards the dialog refocuses the text
 * box. Find Next is enabled or disabled on each text change. The owner can prefill or read the
 * search text through FindWhat.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Galtarix.AscentCapture.ReportViewer
{
    internal class FindForm : UserInterface.HelpForm
    {
        #region Events
        public event FindEventHandler FindEvent;
        #endregion

        #region WinForms Designer variables
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtFind;
        private System.Windows.Forms.Button cmdCancel;
        private System.Windows.Forms.Button cmdHelp;
        private System.Windows.Forms.Button cmdFindNext;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.ComponentModel.Container components;
        #endregion

        #region Constructor and Destructor
        /// <summary>
        /// Hands this form's help ID to the HelpForm base, which the Help button relies on through
        /// ShowHelp.
        /// </summary>
        public FindForm() : base((int)ReportViewerRes.HelpIDs.FindForm)
        {
            InitializeComponent();
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        #endregion



        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FindForm));
            label1 = new System.Windows.Forms.Label();
            txtFind = new System.Windows.Forms.TextBox();
            cmdFindNext = new System.Windows.Forms.Button();
            cmdCancel = new System.Windows.Forms.Button();
            cmdHelp = new System.Windows.Forms.Button();
            tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            tableLayoutPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(label1, "label1");
            label1.FlatStyle = FlatStyle.System;
            label1.Name = "label1";
            // 
            // txtFind
            // 
            resources.ApplyResources(txtFind, "txtFind");
            txtFind.Name = "txtFind";
            txtFind.TextChanged += new EventHandler(this.txtFind_TextChanged);
            // 
            // cmdFindNext
            // 
            resources.ApplyResources(cmdFindNext, "cmdFindNext");
            cmdFindNext.Name = "cmdFindNext";
            cmdFindNext.Click += new EventHandler(this.cmdFindNext_Click);
            // 
            // cmdCancel
            // 
            cmdCancel.DialogResult = DialogResult.Cancel;
            resources.ApplyResources(cmdCancel, "cmdCancel");
            cmdCancel.Name = "cmdCancel";
            // 
            // cmdHelp
            // 
            resources.ApplyResources(cmdHelp, "cmdHelp");
            cmdHelp.Name = "cmdHelp";
            cmdHelp.Click += new EventHandler(this.cmdHelp_Click);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(tableLayoutPanel1, "tableLayoutPanel1");
            tableLayoutPanel1.Controls.Add(label1, 0, 0);
            tableLayoutPanel1.Controls.Add(txtFind, 1, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // FindForm
            // 
            AcceptButton = cmdFindNext;
            resources.ApplyResources(this, "$this");
            CancelButton = cmdCancel;
            Controls.Add(tableLayoutPanel1);
            Controls.Add(cmdHelp);
            Controls.Add(cmdCancel);
            Controls.Add(cmdFindNext);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            Name = "FindForm";
            ShowInTaskbar = false;
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ResumeLayout(false);
        }
        #endregion

        #region Public Properties
        public string FindWhat
        {
            get { return txtFind.Text; }
            // Assigning here raises TextChanged, so a prefilled value also updates the Find Next
            // button.
            set { txtFind.Text = value; }
        }
        #endregion

        #region Private Event Handlers
        private void cmdFindNext_Click(object sender, EventArgs e)
        {
            // Call the event handler in the parent form, getting the
            // result and using that to position the cursor in the text box.
            if (FindEvent != null)
            {
                // One args object is shared by every subscribed handler, so the last handler to
                // set Found decides the outcome.
                FindEventArgs findEvent = new FindEventArgs(txtFind.Text);
                FindEvent(sender, findEvent);

                // No match, or no handler set Found: focus returns to the box with all its text
                // selected, so the user can type a new search straight over it.
                if (false == findEvent.Found)
                {
                    txtFind.Focus();
                    txtFind.SelectAll();
                }
            }
        }

        private void cmdHelp_Click(object sender, EventArgs e)
        {
            ShowHelp();
        }
        private void txtFind_TextChanged(object sender, EventArgs e)
        {
            // Empty text turns Find Next off; for example, deleting the last character leaves
            // Length 0 and the button disabled.
            cmdFindNext.Enabled = (0 != txtFind.Text.Length);
        }
        #endregion

        #region Public Event Handler
        public delegate void FindEventHandler(object sender, FindEventArgs e);
        #endregion

        #region FindEventArgs summary
        internal class FindEventArgs : EventArgs
        {
            private readonly string m_strFindText;
            /// <summary>
            /// Starts false, so a handler that ignores the search counts as "not found".
            /// </summary>
            private bool m_bFound;

            internal FindEventArgs(string strFindText)
            {
                m_strFindText = strFindText;
            }

            public string FindText
            {
                get
                {
                    return m_strFindText;
                }
            }

            public bool Found
            {
                get
                {
                    return m_bFound;
                }
                set
                {
                    m_bFound = value;
                }
            }
        }//End of class
        #endregion
    }//End of class
}

/*
 * Hosts a modal dialog where the user builds an arithmetic formula over the columns of a data
 * extraction grid and names the new column. Column header texts are listed, and double-click, the
 * context menu or drag and drop append them to the equation text as "<Header>", while the operator
 * buttons append " + ", " - ", " * " and " / ". IsValidatedFormula parses the angle-bracket
 * references, maps each header to its grid column's DataPropertyName, substitutes a sample number
 * for every reference and asks the AutoCAD calculator engine to evaluate the result. Only when
 * that succeeds does OK set DialogResult.Yes and expose the formula, written in property names,
 * through Equation and InvolvedColumns.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Data;
using System.Windows.Forms;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.Internal.Calculator;
using Autodesk.Windows;
using Autodesk.Windows.Forms;
using Autodesk.AutoCAD.Internal;
using StringComparison = System.StringComparison;
using Button = System.Windows.Forms.Button;

namespace Autodesk.AutoCAD.DataExtractionWizard
{
	public class InsertFormulaDialog : Form
	{
		/// <summary>
		/// Grid whose columns supply the header texts shown to the user and the DataPropertyName
		/// each header is translated to.
		/// </summary>
		private DataGridView m_view;
        private DataTable m_table;
        private DxReport m_report;
        private int m_columnIndex;
        /// <summary>
        /// Property names referenced by the last formula checked, one entry per reference in text
        /// order, so a column used twice appears twice; cleared at the start of every validation.
        /// </summary>
        private List<string> m_equationColumns;
        /// <summary>
        /// Set only when a validation succeeds; holds the formula with each header replaced by
        /// "&lt;DataPropertyName&gt;", and okButton_Click then strips the brackets.
        /// </summary>
        private string m_equation;

		/// <summary>
		/// Stores the report and grid before InitializeControls, which reads both to fill the
		/// column list and the default name.
		/// </summary>
		public InsertFormulaDialog(DxReport report, DataGridView view, int columnIndex)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            
            //Forms Autoscaling
            columnPictureBox.EnableAutoScaleImage(this);
            equationPictureBox.EnableAutoScaleImage(this);
            columnsListView.EnableAutoScaleColumnHeader(this);

			//
			// Help provider
			//
			helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
			helpProvider.HelpTopic = "InsertFormulaColumnDialog";
			// Each control gets its own help context ID, registered under the help topic set
			// above.
			helpProvider.Add(nameTextBox, DEXT_HIDC_COLUMNHEADER);
			helpProvider.Add(equationTextBox, DEXT_HIDC_EQUATION_TEXTBOX);
			helpProvider.Add(plusButton, DEXT_HIDC_PLUS_BTN);
			helpProvider.Add(minusButton, DEXT_HIDC_MINUS_BTN);
			helpProvider.Add(mutiplyButton, DEXT_HIDC_MUTIPLY_BTN);
			helpProvider.Add(divideButton, DEXT_HIDC_DEVIDE_BTN);
			helpProvider.Add(validateButton, DEXT_HIDC_VALIDATE_BTN);
			helpProvider.Add(columnsListView, DEXT_HIDC_COLUMNS_LISTVIEW);
			helpProvider.Add(cancelButton, DEXT_HIDC_CANCEL_BTN);
			helpProvider.Add(helpButton, DEXT_HIDC_HELP_BTN);
			helpProvider.Add(okButton, DEXT_HIDC_OK_BTN);

            m_table = report.RawReportData;
            m_report = report;
            m_view = view;
            m_columnIndex = columnIndex;
            m_equationColumns = new List<string>();

            InitializeControls();
        }

        /// <summary>
        /// Edit variant: the chained constructor has already filled the list and set a default
        /// name, so the given display name and equation overwrite it here. Setting the equation
        /// text raises TextChanged, which enables OK when the text is not empty.
        /// </summary>
        public InsertFormulaDialog(DxReport report, DataGridView view, int columnIndex,string displayName, string equation) :
            this(report, view, columnIndex)
        {
            nameTextBox.Text = displayName;
            equationTextBox.Text = equation;
            

            this.Text = LocalResources.GetString("EditFormulaDialogTitle");
        }

        /// <summary>
        /// Lists each grid column whose report entry has neither flag bit 16 nor bit 4 set, keyed
        /// by the lowercase header so okButton_Click can detect a name clash regardless of case,
        /// then sets the name box to the report's display name for the localized "Column" word.
        /// </summary>
        private void InitializeControls()
        {
            string strColumn = LocalResources.GetString("Column");
            List<int> columnNumbers = new List<int>();

            columnsListView.Items.Clear();
            foreach (DataGridViewColumn gridColumn in m_view.Columns)
            {
                // The grid column is matched to its report entry through DataPropertyName, not
                // through its header text.
                int index = m_report.IndexOf(gridColumn.DataPropertyName);

                if (((int)m_report[index].Flags & 16) == 0 
                    && ((int)m_report[index].Flags & 4) == 0)
                {
                    string strHeaderText = gridColumn.HeaderText;

                    columnsListView.Items.Add(strHeaderText.ToLower(), strHeaderText, 0);

                    // If the localized word is "Column", a header "Column3" matches the lowercase
                    // ordinal prefix test, leaves "3" and is collected as 3; a remainder that is
                    // not a number throws and is ignored.
                    if (strHeaderText.ToLower().StartsWith(strColumn.ToLower(), StringComparison.Ordinal))
                    {
                        strHeaderText = strHeaderText.Remove(0, strColumn.Length);
                        try
                        {
                            int numberResult = Convert.ToInt32(strHeaderText);

                            if (!columnNumbers.Contains(numberResult))
                                columnNumbers.Add(numberResult);
                        }
                        catch (Exception)
                        { }
                    }
                }
            }

			nameTextBox.Text = m_report.GetColDispName(strColumn);
		}

		/// <summary>
		/// Runs the base scaling first, then passes the same factor to OnScaleControl.
		/// </summary>
		protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
		{
			base.ScaleControl(factor, specified);
			this.OnScaleControl(factor);
		}

		public string NewColumnName
		{
			get
			{
				return nameTextBox.Text;
			}
		}

		public string Equation
		{
			get
			{
				return m_equation;
			}
		}

		public string DisplayedEquation
		{
			get
			{
				return equationTextBox.Text;
			}
		}

		public List<string> InvolvedColumns
		{
			get
			{
				return m_equationColumns;
			}
		}

		/// <summary>
		/// Rejects a name matching any listed header regardless of case, since list keys are
		/// lowercase headers. Otherwise the formula is validated again from the current text, so
		/// edits made after pressing Validate are checked too.
		/// </summary>
		private void okButton_Click(object sender, EventArgs e)
		{
			if (columnsListView.Items.ContainsKey(nameTextBox.Text.ToLower()))
			{
				MessageBox.Show(LocalResources.GetString("DuplicatedColumnName"),
					LocalResources.GetString("Error"), MessageBoxButtons.OK, MessageBoxIcon.Warning);
			}
			else
			{
				if (this.IsValidatedFormula())
				{
					// When the form is shown modally, setting DialogResult closes it; the caller
					// reads the properties afterwards.
					DialogResult = DialogResult.Yes;

					foreach (string strColumnName in m_equationColumns)
					{
						if (m_report.IndexOf(strColumnName) >= 0)
						{
							// Turns "<AreaProp>" into "AreaProp", so Equation refers to bare
							// property names; a reference the report does not know keeps its
							// brackets.
							m_equation = m_equation.Replace(emb(strColumnName), strColumnName);
							//Remove Carriage Return 
							m_equation = m_equation.Replace("\r", "");
							//Remove Line Feed
							m_equation = m_equation.Replace("\n", "");
						}
					}
				}
				else
				{
					MessageBox.Show(LocalResources.GetString("CheckFormulaUnsuccessful"),
						LocalResources.GetString("CheckFormulaUnsuccessfulTitle"), MessageBoxButtons.OK);
					// A failed check disables OK until Validate succeeds or the equation text
					// changes to something non-empty.
					okButton.Enabled = false;
				}
			}
		}

		private void columnsListView_DoubleClick(object sender, EventArgs e)
		{
			if (columnsListView.SelectedItems.Count == 0)
				return;

			// The surrounding spaces stay outside the brackets, so they reach the calculator as
			// plain whitespace between the reference and any operator.
			equationTextBox.Text = equationTextBox.Text + String.Format(" <{0}> ", columnsListView.SelectedItems[0].Text);
		}

		/// <summary>
		/// Operators are always appended at the end of the text, never at the caret.
		/// </summary>
		private void plusButton_Click(object sender, EventArgs e)
		{
			equationTextBox.Text = equationTextBox.Text + " + ";
		}

		private void minusButton_Click(object sender, EventArgs e)
		{
			equationTextBox.Text = equationTextBox.Text + " - ";
		}

		private void mutiplyButton_Click(object sender, EventArgs e)
		{
			equationTextBox.Text = equationTextBox.Text + " * ";
		}

		private void divideButton_Click(object sender, EventArgs e)
		{
			equationTextBox.Text = equationTextBox.Text + " / ";
		}

		private void validateButton_Click(object sender, EventArgs e)
		{
			if (IsValidatedFormula())
			{
				MessageBox.Show(LocalResources.GetString("CheckFormulaSuccessful"),
					LocalResources.GetString("CheckFormulaSuccessfulTitle"), MessageBoxButtons.OK);

				okButton.Enabled = true;
			}
			else
			{
				MessageBox.Show(LocalResources.GetString("CheckFormulaUnsuccessful"),
					LocalResources.GetString("CheckFormulaUnsuccessfulTitle"), MessageBoxButtons.OK);
				okButton.Enabled = false;
			}
		}

		private void insertIntoEquationToolStripMenuItem_Click(object sender, EventArgs e)
		{
			columnsListView_DoubleClick(sender, e);
		}

		/// <summary>
		/// Only enables OK; clearing the text leaves OK as it was.
		/// </summary>
		private void equationTextBox_TextChanged(object sender, EventArgs e)
		{
			if (equationTextBox.Text != "")
			{
				okButton.Enabled = true;
			}
		}

		/// <summary>
		/// Sets the starting state of OK: an equation prefilled by the edit constructor leaves it
		/// enabled, an empty one disables it.
		/// </summary>
		private void InsertFormulaDialog_Load(object sender, EventArgs e)
		{
			if (equationTextBox.Text == null || equationTextBox.Text == "")
				okButton.Enabled = false;
			else
			{
				okButton.Enabled = true;
			}
		}

		/// <summary>
		/// Wraps a name in the angle brackets that mark a column reference, e.g. "Area" becomes
		/// "&lt;Area&gt;".
		/// </summary>
		private string emb(string strval)
		{
			return "<" + strval + ">";
		}

		/// <summary>
		/// Parses the text into header references and the pieces around them, rebuilds it with each
		/// header replaced by its DataPropertyName, and evaluates a copy with sample values. Any
		/// failure, thrown exceptions included, yields false and leaves m_equation unchanged.
		/// </summary>
		private bool IsValidatedFormula()
		{
			try
			{
				bool b = false;
				m_equationColumns.Clear();
				List<string> simpleStrings = new List<string>();
				List<string> splitStrings = new List<string>();
				string strEquation = equationTextBox.Text;
				//Remove Carriage Return 
				strEquation = strEquation.Replace("\r", "");
				//Remove Line Feed
				strEquation = strEquation.Replace("\n", "");

				// Each piece runs from the previous '>' inclusive up to and including the next
				// '<', so the brackets survive the rebuild. For " <Area> * 2" the reference is
				// "Area", the first piece is " <", lastEnd becomes 6 and the tail piece below is
				// "> * 2".
				int lastEnd = 0;

				for (int i = 0; i < strEquation.Length; i++)
				{
					if (strEquation[i] == '<')
					{
						for (int j = i; j < strEquation.Length; j++)
						{
							if (strEquation[j] == '>')
							{
								simpleStrings.Add(strEquation.Substring(i + 1, j - i - 1));
								splitStrings.Add(strEquation.Substring(lastEnd, i - lastEnd + 1));

								lastEnd = j;
								// Resuming the outer scan at the '>' means a '<' inside a
								// reference becomes part of its name, while a '<' with no later
								// '>' leaves b false and fails the check.
								i = j;
								j = strEquation.Length;
								b = true;
								break;
							}
							else
							{
								b = false;
							}
						}

						if (b == false)
						{
							throw new Exception("Don't have enough '>' for '<'");
						}
					}
				}

				// Always true once a reference was found, since lastEnd then points at a '>'; with
				// no references the whole text becomes the single piece.
				if (lastEnd < strEquation.Length)
				{
					splitStrings.Add(strEquation.Substring(lastEnd));
				}

				strEquation = "";

				string strReplaced = null;

				List<string> strColumns = new List<string>();
				foreach (ListViewItem lvItem in columnsListView.Items)
				{
					string strColumnName = lvItem.Text;
					strColumns.Add(strColumnName);
				}

				// References must match a listed header exactly, case included, so columns left
				// out by InitializeControls are rejected here.
				foreach (string str in simpleStrings)
				{
					if (strColumns.IndexOf(str) < 0)
					{
						throw new Exception();
					}
				}

				// To deal with columns having the same name
				Hashtable columnsHash = new Hashtable();
				foreach (DataGridViewColumn gridColumn in m_view.Columns)
				{
					columnsHash[gridColumn.HeaderText] = gridColumn;
				}

				// Pieces and references interleave, piece i preceding reference i, so " <" +
				// "AreaProp" + "> * 2" gives " <AreaProp> * 2".
				for (int i = 0; i < simpleStrings.Count; i++)
				{
					string str = simpleStrings[i];

					DataGridViewColumn gridColumn = columnsHash[str] as DataGridViewColumn;

					strEquation = strEquation + splitStrings[i] + gridColumn.DataPropertyName;
					m_equationColumns.Add(gridColumn.DataPropertyName);
				}

				for (int i = simpleStrings.Count; i < splitStrings.Count; i++)
				{
					strEquation += splitStrings[i];
				}

				strReplaced = strEquation;

				//Give a sample value to every column for the trial evaluation
				foreach (DataGridViewColumn gridColumn in m_view.Columns)
				{
					// Turns " <AreaProp> * 2" into " 1.2345 * 2", a plain numeric expression the
					// calculator can evaluate.
					strReplaced = strReplaced.Replace(emb(gridColumn.DataPropertyName), "1.2345");
				}

				CalcEngine cs = CalcEngine.GetEngine();
				CalcResult result = new CalcResult(new CalcValueType { Type = ValueTypeEnum.VALTYPE_REAL });
				// The result is typed as a real value and no context is passed; only the boolean
				// outcome is used, and the rebuilt formula is kept only on success.
				if (cs.EvaluateExpressionDisableSnap(strReplaced, (CalcContext)null, result))
				{
					m_equation = strEquation;
					return true;
				}
				else
					return false;
			}
			catch (Exception)
			{
				return false;
			}
		}

		private void helpButton_Click(object sender, EventArgs e)
		{
			helpProvider.InvokeHelp();
		}

		/// <summary>
		/// Starts a drag once the left button moves outside the box set in MouseDown; the box is
		/// Empty before any press and after release, so hovering alone never drags.
		/// </summary>
		private void columnsListView_MouseMove(object sender, MouseEventArgs e)
		{
			if ((e.Button & MouseButtons.Left) == MouseButtons.Left)
			{
				if (dragBoxFromMouseDown != Rectangle.Empty && !dragBoxFromMouseDown.Contains(e.X, e.Y))
				{
					//When the mouse is dragged out bounds of the rectangle, a drag starts 
					if (columnsListView.SelectedItems.Count != 0)
					{
						// The dragged text has the same " <Header> " form that a double-click
						// inserts.
						string itemString = String.Format(" <{0}> ", columnsListView.SelectedItems[0].Text);

                        //Create the drag and drop effect
#pragma warning disable CS0618
#pragma warning disable CS0612
						columnsListView.DoDragDrop(itemString, DragDropEffects.Scroll | DragDropEffects.Copy | DragDropEffects.Move);
#pragma warning restore CS0612
#pragma warning restore CS0618
					}
				}
			}
		}

		private void equationTextBox_DragDrop(object sender, DragEventArgs e)
		{
			if (e.Data.GetDataPresent(typeof(System.String)))
			{
				string itemString = (string)e.Data.GetData(typeof(string));

				// Dropped text is appended at the end, not at the drop point.
				equationTextBox.Text += itemString;
			}
		}

		/// <summary>
		/// Any string payload is accepted as a copy, which is among the effects the list view
		/// offers when it starts the drag.
		/// </summary>
		private void equationTextBox_DragOver(object sender, DragEventArgs e)
		{
			if (e.Data.GetDataPresent(typeof(System.String)))
			{
				e.Effect = DragDropEffects.Copy;
			}
			else
			{
				e.Effect = DragDropEffects.None;
			}
		}

		/// <summary>
		/// Records where a drag may start; movement within the system drag size around this point
		/// still counts as a click.
		/// </summary>
		private void columnsListView_MouseDown(object sender, MouseEventArgs e)
		{
			Size dragSize = SystemInformation.DragSize;

			// Create a rectangle using the DragSize, with the mouse position being
			// at the center of the rectangle.
			dragBoxFromMouseDown = new Rectangle(new Point(e.X - (dragSize.Width / 2),
				e.Y - (dragSize.Height / 2)), dragSize);
		}

		private void columnsListView_MouseUp(object sender, MouseEventArgs e)
		{
			dragBoxFromMouseDown = Rectangle.Empty;
		}

		/// <summary>
		/// Mouse moves over the form itself go through the same drag logic.
		/// </summary>
		private void InsertFormulaDialog_MouseMove(object sender, MouseEventArgs e)
		{
			columnsListView_MouseMove(sender, e);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing && (components != null)) 
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

        #region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(InsertFormulaDialog));
			this.equationTextBox = new System.Windows.Forms.RichTextBox();
			this.equationPictureBox = new System.Windows.Forms.PictureBox();
			this.columnPictureBox = new System.Windows.Forms.PictureBox();
			this.nameTextBox = new System.Windows.Forms.TextBox();
			this.divideButton = new System.Windows.Forms.Button();
			this.mutiplyButton = new System.Windows.Forms.Button();
			this.label3 = new System.Windows.Forms.Label();
			this.minusButton = new System.Windows.Forms.Button();
			this.helpButton = new System.Windows.Forms.Button();
			this.plusButton = new System.Windows.Forms.Button();
			this.cancelButton = new System.Windows.Forms.Button();
			this.validateButton = new System.Windows.Forms.Button();
			this.okButton = new System.Windows.Forms.Button();
			this.columnsListView = new System.Windows.Forms.ListView();
			this.columnHeader = new System.Windows.Forms.ColumnHeader();
			this.columnContextMenu = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.insertIntoEquationToolStripMenuItem = new ToolStripMenuItem();
			this.label1 = new Label();
			this.label6 = new Label();
			((System.ComponentModel.ISupportInitialize)(this.equationPictureBox)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.columnPictureBox)).BeginInit();
			this.columnContextMenu.SuspendLayout();
			this.SuspendLayout();
			// 
			// equationTextBox
			// 
			this.equationTextBox.AllowDrop = true;
			resources.ApplyResources(this.equationTextBox, "equationTextBox");
			this.equationTextBox.Name = "equationTextBox";
			this.equationTextBox.DragDrop += new DragEventHandler(equationTextBox_DragDrop);
			this.equationTextBox.TextChanged += new EventHandler(equationTextBox_TextChanged);
			this.equationTextBox.DragOver += new DragEventHandler(equationTextBox_DragOver);
			// 
			// equationPictureBox
			// 
			resources.ApplyResources(this.equationPictureBox, "equationPictureBox");
			this.equationPictureBox.Name = "equationPictureBox";
			this.equationPictureBox.TabStop = false;
			// 
			// columnPictureBox
			// 
			resources.ApplyResources(this.columnPictureBox, "columnPictureBox");
			this.columnPictureBox.Name = "columnPictureBox";
			this.columnPictureBox.TabStop = false;
			// 
			// nameTextBox
			// 
			resources.ApplyResources(this.nameTextBox, "nameTextBox");
			this.nameTextBox.Name = "nameTextBox";
			// 
			// divideButton
			// 
			resources.ApplyResources(this.divideButton, "divideButton");
			this.divideButton.Name = "divideButton";
			this.divideButton.UseVisualStyleBackColor = true;
			this.divideButton.Click += new EventHandler(divideButton_Click);
			// 
			// mutiplyButton
			// 
			resources.ApplyResources(this.mutiplyButton, "mutiplyButton");
			this.mutiplyButton.Name = "mutiplyButton";
			this.mutiplyButton.UseVisualStyleBackColor = true;
			this.mutiplyButton.Click += new EventHandler(mutiplyButton_Click);
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// minusButton
			// 
			resources.ApplyResources(this.minusButton, "minusButton");
			this.minusButton.Name = "minusButton";
			this.minusButton.UseVisualStyleBackColor = true;
			this.minusButton.Click += new EventHandler(minusButton_Click);
			// 
			// helpButton
			// 
			resources.ApplyResources(this.helpButton, "helpButton");
			this.helpButton.Name = "helpButton";
			this.helpButton.UseVisualStyleBackColor = true;
			this.helpButton.Click += new EventHandler(helpButton_Click);
			// 
			// plusButton
			// 
			resources.ApplyResources(this.plusButton, "plusButton");
			this.plusButton.Name = "plusButton";
			this.plusButton.UseVisualStyleBackColor = true;
			this.plusButton.Click += new EventHandler(plusButton_Click);
			// 
			// cancelButton
			// 
			resources.ApplyResources(this.cancelButton, "cancelButton");
			this.cancelButton.DialogResult = DialogResult.Cancel;
			this.cancelButton.Name = "cancelButton";
			this.cancelButton.UseVisualStyleBackColor = true;
			// 
			// validateButton
			// 
			resources.ApplyResources(this.validateButton, "validateButton");
			this.validateButton.Name = "validateButton";
			this.validateButton.UseVisualStyleBackColor = true;
			this.validateButton.Click += new EventHandler(validateButton_Click);
			// 
			// okButton
			// 
			resources.ApplyResources(this.okButton, "okButton");
			this.okButton.Name = "okButton";
			this.okButton.UseVisualStyleBackColor = true;
			this.okButton.Click += new EventHandler(okButton_Click);
			// 
			// columnsListView
			// 
			resources.ApplyResources(this.columnsListView, "columnsListView");
			this.columnsListView.Columns.AddRange(new[] { this.columnHeader });
			this.columnsListView.ContextMenuStrip = this.columnContextMenu;
			this.columnsListView.MultiSelect = false;
			this.columnsListView.Name = "columnsListView";
			this.columnsListView.Sorting = SortOrder.Ascending;
			this.columnsListView.UseCompatibleStateImageBehavior = false;
			this.columnsListView.View = View.Details;
			this.columnsListView.DoubleClick += new EventHandler(columnsListView_DoubleClick);
			this.columnsListView.MouseUp += new MouseEventHandler(columnsListView_MouseUp);
			this.columnsListView.MouseMove += new MouseEventHandler(columnsListView_MouseMove);
			this.columnsListView.MouseDown += new MouseEventHandler(columnsListView_MouseDown);
			// 
			// columnHeader
			// 
			resources.ApplyResources(this.columnHeader, "columnHeader");
			// 
			// columnContextMenu
			// 
			this.columnContextMenu.Items.AddRange(new ToolStripItem[] { this.insertIntoEquationToolStripMenuItem });
			this.columnContextMenu.Name = "columnContextMenu";
			resources.ApplyResources(this.columnContextMenu, "columnContextMenu");
			// 
			// insertIntoEquationToolStripMenuItem
			// 
			this.insertIntoEquationToolStripMenuItem.Name = "insertIntoEquationToolStripMenuItem";
			resources.ApplyResources(this.insertIntoEquationToolStripMenuItem, "insertIntoEquationToolStripMenuItem");
			this.insertIntoEquationToolStripMenuItem.Click += new EventHandler(insertIntoEquationToolStripMenuItem_Click);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// label6
			// 
			resources.ApplyResources(this.label6, "label6");
			this.label6.Name = "label6";
			// 
			// InsertFormulaDialog
			// 
			this.AcceptButton = this.okButton;
			resources.ApplyResources(this, "$this");
			this.CancelButton = this.cancelButton;
			this.Controls.Add(this.equationTextBox);
			this.Controls.Add(this.equationPictureBox);
			this.Controls.Add(this.columnPictureBox);
			this.Controls.Add(this.nameTextBox);
			this.Controls.Add(this.divideButton);
			this.Controls.Add(this.mutiplyButton);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.minusButton);
			this.Controls.Add(this.helpButton);
			this.Controls.Add(this.plusButton);
			this.Controls.Add(this.cancelButton);
			this.Controls.Add(this.validateButton);
			this.Controls.Add(this.okButton);
			this.Controls.Add(this.columnsListView);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.label6);
			this.HelpButton = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "InsertFormulaDialog";
			this.ShowInTaskbar = false;
			this.SizeGripStyle = SizeGripStyle.Show;
			this.EnableDefaultAutoScale(AutoScaleMode.Dpi, true);
			this.MouseMove += new MouseEventHandler(InsertFormulaDialog_MouseMove);
			this.Load += new EventHandler(InsertFormulaDialog_Load);
			((System.ComponentModel.ISupportInitialize)(this.equationPictureBox)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.columnPictureBox)).EndInit();
			this.columnContextMenu.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion
		private RichTextBox equationTextBox;
		private PictureBox equationPictureBox;
		private PictureBox columnPictureBox;
		private TextBox nameTextBox;
		private Button divideButton;
		private Button mutiplyButton;
		private Label label3;
		private Button minusButton;
		private Button helpButton;
		private Button plusButton;
		private Button cancelButton;
		private Button validateButton;
		private Button okButton;
		private ListView columnsListView;
		private Label label1;
		private Label label6;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		private ColumnHeader columnHeader;
		/// <summary>
		/// Box around the last mouse press in the column list; Rectangle.Empty when no press is
		/// active.
		/// </summary>
		private Rectangle dragBoxFromMouseDown;
		private ContextMenuStrip columnContextMenu;
		private ToolStripMenuItem insertIntoEquationToolStripMenuItem;
		private Internal.Forms.HelpProvider helpProvider;

		/// <summary>
		/// Help context IDs registered per control in the constructor; each value equals its
		/// constant's name.
		/// </summary>
		const string DEXT_HIDC_COLUMNHEADER = "DEXT_HIDC_COLUMNHEADER";
		const string DEXT_HIDC_EQUATION_TEXTBOX = "DEXT_HIDC_EQUATION_TEXTBOX";
		const string DEXT_HIDC_PLUS_BTN = "DEXT_HIDC_PLUS_BTN";
		const string DEXT_HIDC_MINUS_BTN = "DEXT_HIDC_MINUS_BTN";
		const string DEXT_HIDC_MUTIPLY_BTN = "DEXT_HIDC_MUTIPLY_BTN";
		const string DEXT_HIDC_DEVIDE_BTN = "DEXT_HIDC_DEVIDE_BTN";
		const string DEXT_HIDC_VALIDATE_BTN = "DEXT_HIDC_VALIDATE_BTN";
		const string DEXT_HIDC_COLUMNS_LISTVIEW = "DEXT_HIDC_COLUMNS_LISTVIEW";
		const string DEXT_HIDC_CANCEL_BTN = "DEXT_HIDC_CANCEL_BTN";
		const string DEXT_HIDC_HELP_BTN = "DEXT_HIDC_HELP_BTN";
		const string DEXT_HIDC_OK_BTN = "DEXT_HIDC_OK_BTN";

	}
}

/*
 * A dialog that builds a DataView row-filter string for one report column from a chosen comparison
 * and a checklist of the column's values. InitialDialog fills the lists and keeps the 14 designer
 * condition strings in m_conditions as an index table. If the column already has a filter,
 * InitialDialog parses it back with ParseFilter. OkButton_Click writes that same text format,
 * test-applies it to the report's DataView and keeps it in Filter only if it is accepted. Because
 * ParseFilter's regex reads exactly what OkButton_Click writes, the two have to change together.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Autodesk.AutoCAD.DataExtraction;
using Autodesk.AutoCAD.Internal.Forms;
using Autodesk.AutoCAD.Runtime;
using Autodesk.Windows.Forms;

namespace Autodesk.AutoCAD.DataExtractionWizard;

public class FilterOptionsDialog : Form
{
    /// <summary>
    /// Condition strings in designer order; code throughout selects a condition by its index here,
    /// 0 to 13.
    /// </summary>
    private List<string> m_conditions;

    private List<object> m_objList;

    private string m_tblColName;

    private string m_filter;

    private DxReport m_report;

    /// <summary>
    /// One List&lt;string&gt; per m_conditions entry holding its filter operator, or two operators
    /// for indices 7 and 8.
    /// </summary>
    private List<object> m_oplist = new List<object>();

    private const string DEXT_HIDC_VALUE_LISTVIEW = "DEXT_HIDC_VALUE_LISTVIEW";

    private const string DEXT_HIDC_FIRSTVALUE_COMBOBOX = "DEXT_HIDC_FIRSTVALUE_COMBOBOX";

    private const string DEXT_HIDC_CONDITION_COMBOBOX = "DEXT_HIDC_CONDITION_COMBOBOX";

    private const string DEXT_HIDC_COLUMNHEADER1 = "DEXT_HIDC_COLUMNHEADER1";

    private const string DEXT_HIDC_CANCEL_BTN = "DEXT_HIDC_CANCEL_BTN";

    private const string DEXT_HIDC_OK_BTN = "DEXT_HIDC_OK_BTN";

    private IContainer components;

    private Button cancelButton;

    private Label andLabel;

    private ListView valueListView;

    private ColumnHeader columnHeader1;

    private Button okButton;

    private Label label2;

    private Label label1;

    private ComboBox secondValueComboBox;

    private ComboBox conditionComboBox;

    private ComboBox firstValueComboBox;

    private Autodesk.AutoCAD.Internal.Forms.HelpProvider helpProvider;

    /// <summary>
    /// A null report throws. InitializeComponent has to run before the help registration and
    /// InitialDialog, because both use the controls it creates.
    /// </summary>
    public FilterOptionsDialog(DxReport report, string title, string tblColName, Type t, List<object> valueList)
    {
        if (report == null)
        {
            throw new ArgumentNullException();
        }
        m_report = report;
        InitializeComponent();
        valueListView.EnableAutoScaleColumnHeader(this);
        helpProvider = new Autodesk.AutoCAD.Internal.Forms.HelpProvider();
        helpProvider.HelpTopic = "FilterOptionsDialog";
        helpProvider.Add(valueListView, "DEXT_HIDC_VALUE_LISTVIEW");
        helpProvider.Add(firstValueComboBox, "DEXT_HIDC_FIRSTVALUE_COMBOBOX");
        helpProvider.Add(conditionComboBox, "DEXT_HIDC_CONDITION_COMBOBOX");
        helpProvider.Add(columnHeader1, "DEXT_HIDC_COLUMNHEADER1");
        helpProvider.Add(cancelButton, "DEXT_HIDC_CANCEL_BTN");
        helpProvider.Add(okButton, "DEXT_HIDC_OK_BTN");
        InitialDialog(title, tblColName, t, valueList);
    }

    public void InitialDialog(string title, string tblColName, Type t, List<object> valueList)
    {
        Text = string.Format(LocalResources.GetString("FilterDialogTitle"), title);
        m_tblColName = tblColName;
        m_objList = valueList;
        valueListView.BeginUpdate();
        firstValueComboBox.BeginUpdate();
        secondValueComboBox.BeginUpdate();
        // Every value starts checked, meaning included; each unchecked value later becomes a <>
        // exclusion.
        foreach (object obj in m_objList)
        {
            valueListView.Items.Add(obj.ToString()).Checked = true;
            firstValueComboBox.Items.Add(obj.ToString());
            secondValueComboBox.Items.Add(obj.ToString());
        }
        valueListView.EndUpdate();
        firstValueComboBox.EndUpdate();
        secondValueComboBox.EndUpdate();
        // Copies the 14 designer items before the combo is cleared, so the index positions used
        // below stay fixed whatever subset is shown.
        m_conditions = new List<string>();
        foreach (string condition in conditionComboBox.Items)
        {
            m_conditions.Add(condition);
        }
        conditionComboBox.Items.Clear();
        // For int, double or float columns, the combo shows m_conditions 0 to 8. For other types
        // it shows only 0 and 10 to 13. Index 9 is never shown.
        if (t == typeof(int) || t == typeof(double) || t == typeof(float))
        {
            for (int j = 0; j < 9; j++)
            {
                conditionComboBox.Items.Add(m_conditions[j]);
            }
        }
        else
        {
            conditionComboBox.Items.Add(m_conditions[0]);
            for (int k = 10; k < 14; k++)
            {
                conditionComboBox.Items.Add(m_conditions[k]);
            }
        }
        conditionComboBox.SelectedIndex = 0;
        // This array runs parallel to m_conditions. Entries 7 and 8 are replaced by operator pairs
        // in the loop below.
        string[] conditionOperators = new string[14] { "", ">", ">=", "<", "<=", "=", "<>", m_conditions[7], m_conditions[8], "-----", "=", "<>", " LIKE ", " LIKE " };
        foreach (string c in m_conditions)
        {
            List<string> list = new List<string>();
            if (c == m_conditions[7])
            {
                list.Add(">");
                list.Add("<");
            }
            else if (c == m_conditions[8])
            {
                list.Add("<");
                list.Add(">");
            }
            else
            {
                // IndexOf returns the first match, so two identical condition strings would share
                // the first one's operator.
                int i = m_conditions.IndexOf(c);
                list.Add(conditionOperators[i]);
            }
            m_oplist.Add(list);
        }
        // Reads the column's stored filter from the report, so that reopening the dialog restores
        // the earlier choice.
        int columnIndex = m_report.IndexOf(m_tblColName);
        string filter = m_report[columnIndex].Filter;
        if (filter != null && filter != string.Empty)
        {
            ParseFilter(m_tblColName, filter, out var operators, out var operands, out var strConj, out var values);
            // A conjunction means a two-sided condition. AND selects combo item 7 and anything
            // else selects item 8; these positions line up with m_conditions 7 and 8 only in the
            // numeric list.
            if (strConj != null && strConj != string.Empty)
            {
                if (strConj.Trim().ToUpper() == "AND")
                {
                    conditionComboBox.SelectedIndex = 7;
                }
                else
                {
                    conditionComboBox.SelectedIndex = 8;
                }
                firstValueComboBox.Text = operands[0];
                secondValueComboBox.Text = operands[1];
            }
            else if (operators != null && operators.Count > 0)
            {
                int l = 0;
                // Finds the first m_oplist entry whose first operator, trimmed, equals the parsed
                // operator. For example, "=" stops at 5, before 10.
                while (l < m_oplist.Count && !(operators[0].Trim() == ((List<string>)m_oplist[l])[0].Trim()))
                {
                    l++;
                }
                // LIKE is resolved by wildcard placement. '%x%' maps to 12 and 'x%' maps to 13,
                // mirroring OkButton_Click, and the % signs are removed before the text is shown.
                if (operators[0].Trim().ToUpper() == "LIKE")
                {
                    l = ((operands[0][0] == '%') ? 12 : 13);
                    operands[0] = operands[0].Replace("%", "");
                }
                // Selects the visible item with that condition's text. If none is shown, the
                // selection stays at item 0.
                for (int m = 0; m < conditionComboBox.Items.Count; m++)
                {
                    if (conditionComboBox.Items[m].ToString() == m_conditions[l])
                    {
                        conditionComboBox.SelectedIndex = m;
                        firstValueComboBox.Text = operands[0];
                        break;
                    }
                }
            }
            // Values that the stored filter excluded are unchecked again.
            foreach (ListViewItem item in valueListView.Items)
            {
                if (values.Contains(item.Text))
                {
                    item.Checked = false;
                }
            }
        }
    }

    protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
    {
        base.ScaleControl(factor, specified);
        this.OnScaleControl(factor);
    }

    public string Filter
    {
        get
        {
            return m_filter;
        }
        set
        {
            m_filter = value;
        }
    }

    /// <summary>
    /// Only the two-sided conditions, 7 and 8, use the second value box and its label.
    /// </summary>
    private void conditionComboBox_SelectedIndexChanged(object sender, EventArgs e)
    {
        if (conditionComboBox.SelectedItem.ToString() == m_conditions[7] || conditionComboBox.SelectedItem.ToString() == m_conditions[8])
        {
            andLabel.Enabled = true;
            secondValueComboBox.Enabled = true;
        }
        else
        {
            andLabel.Enabled = false;
            secondValueComboBox.Enabled = false;
        }
    }

    private void OkButton_Click(object sender, EventArgs e)
    {
        string text;
        // Falls back to the combo's Text when no item is selected.
        if (conditionComboBox.SelectedItem == null)
        {
            text = conditionComboBox.Text;
        }
        else
        {
            text = conditionComboBox.SelectedItem.ToString();
        }
        // Item 0 is m_conditions[0] in both lists and produces no comparison.
        if (text == conditionComboBox.Items[0].ToString())
        {
            m_filter = "";
        }
        else if (text == m_conditions[1])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, ">", firstValueComboBox.Text);
        }
        else if (text == m_conditions[2])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, ">=", firstValueComboBox.Text);
        }
        else if (text == m_conditions[3])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, "<", firstValueComboBox.Text);
        }
        else if (text == m_conditions[4])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, "<=", firstValueComboBox.Text);
        }
        else if (text == m_conditions[5])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, "=", firstValueComboBox.Text);
        }
        else if (text == m_conditions[6])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, "<>", firstValueComboBox.Text);
        }
        else if (text == m_conditions[7])
        {
            // Condition 7 writes > first value AND < second value; condition 8 writes < first OR >
            // second. The order matters because InitialDialog reads operands[0] and operands[1]
            // back into the first and second boxes.
            m_filter = string.Format("[{0}] {1} '{2}' AND [{3}] {4} '{5}'", m_tblColName, ">", firstValueComboBox.Text, m_tblColName, "<", secondValueComboBox.Text);
        }
        else if (text == m_conditions[8])
        {
            m_filter = string.Format("[{0}] {1} '{2}' OR [{3}] {4} '{5}'", m_tblColName, "<", firstValueComboBox.Text, m_tblColName, ">", secondValueComboBox.Text);
        }
        else if (text == m_conditions[10])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, "=", firstValueComboBox.Text);
        }
        else if (text == m_conditions[11])
        {
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, "<>", firstValueComboBox.Text);
        }
        else if (text == m_conditions[12])
        {
            // Condition 12 wraps the value in % on both sides and condition 13 only appends one;
            // ParseFilter tells them apart by the leading %.
            m_filter = string.Format("[{0}] {1} '%{2}%'", m_tblColName, " LIKE ", firstValueComboBox.Text);
        }
        else if (text == m_conditions[13])
        {
            m_filter = string.Format("[{0}] {1} '{2}%'", m_tblColName, " LIKE ", firstValueComboBox.Text);
        }
        else
        {
            // Used for any text not matched above, such as index 9; the condition text itself
            // becomes the operator.
            m_filter = string.Format("[{0}] {1} '{2}'", m_tblColName, text, firstValueComboBox.Text);
        }
        // Adds the AND joiner only when a comparison already exists, so a filter with only
        // exclusions does not start with AND.
        bool hasExclusions = false;
        foreach (ListViewItem item in valueListView.Items)
        {
            if (!item.Checked)
            {
                if (m_filter != null && m_filter != "")
                {
                    m_filter += " AND ";
                }
                hasExclusions = true;
                break;
            }
        }
        StringBuilder stringBuilder = new StringBuilder();
        foreach (ListViewItem item in valueListView.Items)
        {
            if (!item.Checked)
            {
                if (stringBuilder.ToString() != string.Empty)
                {
                    stringBuilder.Append(" AND ");
                }
                stringBuilder.Append("{0}");
                stringBuilder.Append("<>");
                stringBuilder.Append("'");
                // Braces are doubled because this text becomes a format string at the append
                // below, where {0} is replaced by the bracketed column. For example, unchecked "a"
                // and "b{1}" give [C]<>'a' AND [C]<>'b{1}'.
                stringBuilder.Append(item.Text.Replace("{", "{{").Replace("}", "}}"));
                stringBuilder.Append("'");
            }
        }
        if (hasExclusions)
        {
            m_filter += string.Format("(" + stringBuilder.ToString() + ")", "[" + m_tblColName + "]");
        }
        // Example: column Count, condition 1, value 5 and unchecked 7 give ([Count] > '5' AND
        // ([Count]<>'7')). An empty filter stays empty and is not wrapped.
        if (m_filter != null && m_filter.Length > 0)
        {
            m_filter = m_filter.Insert(0, "(");
            m_filter = m_filter.Insert(m_filter.Length, ")");
        }
        // Setting RowFilter is only a syntax check. The previous filter is restored on both paths,
        // so the dialog never changes the view; the caller takes the result from Filter.
        DataView reportView = m_report.ReportView;
        string rowFilter = reportView.RowFilter;
        try
        {
            reportView.RowFilter = m_filter;
        }
        catch
        {
            MessageBox.Show(LocalResources.GetString("InvalidFilter"), LocalResources.GetString("InvalidFilterTitle"), MessageBoxButtons.OK, MessageBoxIcon.Hand);
            reportView.RowFilter = rowFilter;
            return;
        }
        reportView.RowFilter = rowFilter;
        base.DialogResult = DialogResult.OK;
        Close();
    }

    /// <summary>
    /// One regex built from the column name reads the outer parenthesised filter. It takes one or
    /// two comparisons, with the conjunction between them, and then an optional inner parenthesised
    /// part holding the &lt;&gt; exclusions. For ([Count] &gt; '5' AND ([Count]&lt;&gt;'7')) it
    /// gives op1 " &gt; ", value1 5 and values [7]. The conjunction group cannot contain "(", so "
    /// AND (" is not taken as a second comparison.
    /// </summary>
    private void ParseFilter(string strCol, string strFilter, out List<string> operators, out List<string> operands, out string strConj, out List<string> values)
    {
        strConj = null;
        operators = new List<string>();
        operands = new List<string>();
        values = new List<string>();
        string pattern = "(?<part1>\\[{0}\\](?<op1>[^']+)'(?<value1>[^']*)'(?<2>(?<conj>[^'\\(]+)\\[{0}\\](?<op2>[^']+)'(?<value2>[^']*)')?)?";
        // Formats twice: first to insert the pattern, whose own {0} placeholders survive, and then
        // to put strCol in every {0}. The column name enters the regex unescaped.
        Regex regex = new Regex(string.Format(string.Format("\\({0}([^\\(]*\\((?<part2>.*)\\))?\\)", pattern), strCol));
        Match match = regex.Match(strFilter);
        if (match.Success)
        {
            Group value1Group = match.Groups["value1"];
            Group op1Group = match.Groups["op1"];
            Group op2Group = match.Groups["op2"];
            Group value2Group = match.Groups["value2"];
            Group conjGroup = match.Groups["conj"];
            Group part2Group = match.Groups["part2"];
            if (op1Group != null && op1Group.ToString() != string.Empty)
            {
                operands.Add(value1Group.ToString());
                operators.Add(op1Group.ToString());
            }
            if (conjGroup != null && conjGroup.ToString() != string.Empty)
            {
                operators.Add(op2Group.ToString());
                operands.Add(value2Group.ToString());
                strConj = conjGroup.ToString();
            }
            // A second regex collects every quoted value from the exclusion part. For ([C]<>'a')
            // on its own, the outer comparison is skipped and values is [a].
            if (part2Group != null && part2Group.ToString() != string.Empty)
            {
                for (Match valueMatch = new Regex($"(?<all>\\[{strCol}\\](?<op>[^']+)'(?<value>[^']*)')").Match(part2Group.ToString()); valueMatch.Success; valueMatch = valueMatch.NextMatch())
                {
                    Group valueGroup = valueMatch.Groups["value"];
                    values.Add(valueGroup.ToString());
                }
            }
        }
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    /// <summary>
    /// Designer setup. The order of the 14 condition resource strings added here defines every
    /// index used for m_conditions.
    /// </summary>
    private void InitializeComponent()
    {
        System.ComponentModel.ComponentResourceManager componentResourceManager = new System.ComponentModel.ComponentResourceManager(typeof(Autodesk.AutoCAD.DataExtractionWizard.FilterOptionsDialog));
        this.cancelButton = new System.Windows.Forms.Button();
        this.andLabel = new System.Windows.Forms.Label();
        this.valueListView = new System.Windows.Forms.ListView();
        this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
        this.okButton = new System.Windows.Forms.Button();
        this.label2 = new System.Windows.Forms.Label();
        this.label1 = new System.Windows.Forms.Label();
        this.secondValueComboBox = new System.Windows.Forms.ComboBox();
        this.conditionComboBox = new System.Windows.Forms.ComboBox();
        this.firstValueComboBox = new System.Windows.Forms.ComboBox();
        this.SuspendLayout();
        componentResourceManager.ApplyResources(this.cancelButton, "cancelButton");
        this.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.cancelButton.Name = "cancelButton";
        this.cancelButton.UseVisualStyleBackColor = true;
        componentResourceManager.ApplyResources(this.andLabel, "andLabel");
        this.andLabel.Name = "andLabel";
        componentResourceManager.ApplyResources(this.valueListView, "valueListView");
        this.valueListView.CheckBoxes = true;
        this.valueListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[1] { this.columnHeader1 });
        this.valueListView.GridLines = true;
        this.valueListView.Name = "valueListView";
        this.valueListView.UseCompatibleStateImageBehavior = false;
        this.valueListView.View = System.Windows.Forms.View.Details;
        componentResourceManager.ApplyResources(this.columnHeader1, "columnHeader1");
        componentResourceManager.ApplyResources(this.okButton, "okButton");
        this.okButton.Name = "okButton";
        this.okButton.UseVisualStyleBackColor = true;
        this.okButton.Click += new System.EventHandler(OkButton_Click);
        componentResourceManager.ApplyResources(this.label2, "label2");
        this.label2.Name = "label2";
        componentResourceManager.ApplyResources(this.label1, "label1");
        this.label1.Name = "label1";
        this.secondValueComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.secondValueComboBox.FormattingEnabled = true;
        componentResourceManager.ApplyResources(this.secondValueComboBox, "secondValueComboBox");
        this.secondValueComboBox.Name = "secondValueComboBox";
        componentResourceManager.ApplyResources(this.conditionComboBox, "conditionComboBox");
        this.conditionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.conditionComboBox.FormattingEnabled = true;
        this.conditionComboBox.Items.AddRange(new object[14]
        {
            componentResourceManager.GetString("conditionComboBox.Items"),
            componentResourceManager.GetString("conditionComboBox.Items1"),
            componentResourceManager.GetString("conditionComboBox.Items2"),
            componentResourceManager.GetString("conditionComboBox.Items3"),
            componentResourceManager.GetString("conditionComboBox.Items4"),
            componentResourceManager.GetString("conditionComboBox.Items5"),
            componentResourceManager.GetString("conditionComboBox.Items6"),
            componentResourceManager.GetString("conditionComboBox.Items7"),
            componentResourceManager.GetString("conditionComboBox.Items8"),
            componentResourceManager.GetString("conditionComboBox.Items9"),
            componentResourceManager.GetString("conditionComboBox.Items10"),
            componentResourceManager.GetString("conditionComboBox.Items11"),
            componentResourceManager.GetString("conditionComboBox.Items12"),
            componentResourceManager.GetString("conditionComboBox.Items13")
        });
        this.conditionComboBox.Name = "conditionComboBox";
        this.conditionComboBox.SelectedIndexChanged += new System.EventHandler(conditionComboBox_SelectedIndexChanged);
        this.firstValueComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.firstValueComboBox.FormattingEnabled = true;
        componentResourceManager.ApplyResources(this.firstValueComboBox, "firstValueComboBox");
        this.firstValueComboBox.Name = "firstValueComboBox";
        this.AcceptButton = this.okButton;
        componentResourceManager.ApplyResources(this, "$this");
        this.CancelButton = this.cancelButton;
        this.Controls.Add(this.cancelButton);
        this.Controls.Add(this.andLabel);
        this.Controls.Add(this.valueListView);
        this.Controls.Add(this.okButton);
        this.Controls.Add(this.label2);
        this.Controls.Add(this.label1);
        this.Controls.Add(this.secondValueComboBox);
        this.Controls.Add(this.conditionComboBox);
        this.Controls.Add(this.firstValueComboBox);
        this.HelpButton = true;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "FilterOptionsDialog";
        this.EnableDefaultAutoScale(System.Windows.Forms.AutoScaleMode.Dpi, true);
        this.ResumeLayout(false);
        this.PerformLayout();
    }
}

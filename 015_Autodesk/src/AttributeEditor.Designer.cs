using System.Windows.Forms;

partial class AttributeEditor
{
    #region Windows Form Designer generated code

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
        var resources = new System.ComponentModel.ComponentResourceManager(typeof(AttributeEditor));
        _myDataGridView = new DataGridView();
        buttonOK = new Button();
        buttonCancel = new Button();
        buttonHelp = new Button();
        label1 = new Label();
        label2 = new Label();
        AdvancedBtn = new Button();
        DWGHandleLable = new Label();
        label5 = new Label();
        GUIDLable = new Label();
        RegAppNameLable = new Label();
        label4 = new Label();
        label3 = new Label();
        LayerOut = new TableLayoutPanel();
        panel1 = new Panel();
        panel2 = new Panel();
        ((System.ComponentModel.ISupportInitialize)_myDataGridView).BeginInit();
        LayerOut.SuspendLayout();
        panel1.SuspendLayout();
        panel2.SuspendLayout();
        SuspendLayout();
        // 
        // _myDataGridView
        // 
        _myDataGridView.AllowUserToDeleteRows = false;
        _myDataGridView.AllowUserToResizeRows = false;
        _myDataGridView.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill;
        _myDataGridView.BackgroundColor = System.Drawing.SystemColors.ActiveCaption;
        resources.ApplyResources(_myDataGridView, "_myDataGridView");
        _myDataGridView.MultiSelect = false;
        _myDataGridView.Name = "_myDataGridView";
        _myDataGridView.RowHeadersVisible = false;
        _myDataGridView.RowTemplate.Height = 24;
        _myDataGridView.SelectionMode = DataGridViewSelectionMode.CellSelect;
        _myDataGridView.CellClick += _myDataGridView_CellClick;
        _myDataGridView.CellEndEdit += _myDataGridView_CellEndEdit;
        _myDataGridView.CellValidating += _myDataGridView_CellValidating;
        _myDataGridView.DataError += _myDataGridView_DataError;
        _myDataGridView.EditingControlShowing += DataGridView_EditingControlShowing;
        _myDataGridView.MouseUp += Grid_MouseUp;
        // 
        // buttonOK
        // 
        resources.ApplyResources(buttonOK, "buttonOK");
        buttonOK.Name = "buttonOK";
        buttonOK.UseVisualStyleBackColor = true;
        buttonOK.Click += buttonOK_Click;
        // 
        // buttonCancel
        // 
        resources.ApplyResources(buttonCancel, "buttonCancel");
        buttonCancel.DialogResult = DialogResult.Cancel;
        buttonCancel.Name = "buttonCancel";
        buttonCancel.UseVisualStyleBackColor = true;
        buttonCancel.Click += buttonCancel_Click;
        // 
        // buttonHelp
        // 
        resources.ApplyResources(buttonHelp, "buttonHelp");
        buttonHelp.Name = "buttonHelp";
        buttonHelp.UseVisualStyleBackColor = true;
        buttonHelp.Click += buttonHelp_Click;
        // 
        // label1
        // 
        resources.ApplyResources(label1, "label1");
        label1.Name = "label1";
        // 
        // label2
        // 
        resources.ApplyResources(label2, "label2");
        label2.Name = "label2";

        resources.ApplyResources(AdvancedBtn, "AdvancedBtn");
        AdvancedBtn.BackgroundImage = Autodesk.Interop.ConnectionPoint.LocalResources.ChovrenDown;
        AdvancedBtn.FlatAppearance.BorderSize = 0;
        AdvancedBtn.Name = "AdvancedBtn";
        AdvancedBtn.UseVisualStyleBackColor = true;
        AdvancedBtn.Click += AdvancedBtn_Click;
        // 
        // DWGHandleLable
        // 
        resources.ApplyResources(DWGHandleLable, "DWGHandleLable");
        DWGHandleLable.Name = "DWGHandleLable";
        // 
        // label5
        // 
        resources.ApplyResources(label5, "label5");
        label5.Name = "label5";
        // 
        // GUIDLable
        // 
        resources.ApplyResources(GUIDLable, "GUIDLable");
        GUIDLable.Name = "GUIDLable";
        // 
        // RegAppNameLable
        // 
        resources.ApplyResources(RegAppNameLable, "RegAppNameLable");
        RegAppNameLable.Name = "RegAppNameLable";
        // 
        // label4
        // 
        resources.ApplyResources(label4, "label4");
        label4.Name = "label4";
        // 
        // label3
        // 
        resources.ApplyResources(label3, "label3");
        label3.Name = "label3";
        // 
        // LayerOut
        //     
        resources.ApplyResources(LayerOut, "LayerOut");
        LayerOut.Controls.Add(_myDataGridView, 0, 1);
        LayerOut.Controls.Add(label1, 0, 0);
        LayerOut.Controls.Add(panel1, 0, 2);
        LayerOut.Controls.Add(panel2, 0, 3);
        LayerOut.Name = "LayerOut";

        resources.ApplyResources(panel1, "panel1");
        panel1.Controls.Add(label2);
        panel1.Controls.Add(AdvancedBtn);
        panel1.Name = "panel1";

        panel2.Controls.Add(DWGHandleLable);
        panel2.Controls.Add(label3);
        panel2.Controls.Add(label5);
        panel2.Controls.Add(label4);
        panel2.Controls.Add(GUIDLable);
        panel2.Controls.Add(RegAppNameLable);
        resources.ApplyResources(panel2, "panel2");
        panel2.Name = "panel2";
        //
        // AttributeEditor
        //
        resources.ApplyResources(this, "$this");
        this.CancelButton = buttonCancel;
        this.Controls.Add(LayerOut);
        this.Controls.Add(buttonHelp);
        this.Controls.Add(buttonCancel);
        this.Controls.Add(buttonOK);
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "AttributeEditor";
        ((System.ComponentModel.ISupportInitialize)_myDataGridView).EndInit();
        LayerOut.ResumeLayout(false);
        LayerOut.PerformLayout();
        panel1.ResumeLayout(false);
        panel1.PerformLayout();
        panel2.ResumeLayout(false);
        panel2.PerformLayout();
        this.ResumeLayout(false);
    }

    #endregion

    private DataGridView _myDataGridView;
    private Autodesk.Interop.ConnectionPoint.ConnectionPointReferenceUtil _cp;
    private bool _isFromXRef;
    private System.Windows.Forms.Button buttonCancel;
    private System.Windows.Forms.Button buttonOK;
    private string _unit;
    private ComboBox _cb;
    private const string PIPE_SIZE = "Pipe Size";
    private const string PIPE_UNIT = "Pipe Units";
    private const string END_TYPE = "End Type";
    private const string DOMAIN = "Domain";
    private Label label1;
    private Button buttonHelp;
    private Button AdvancedBtn;
    private Label label2;
    private Label DWGHandleLable;
    private Label label5;
    private Label GUIDLable;
    private Label RegAppNameLable;
    private Label label4;
    private Label label3;
    private int _pipeUnitRowIndex = -1;
    private int _pipeSizeRowIndex = -1;
    private TableLayoutPanel LayerOut;
    private Panel panel1;
    private Panel panel2;
}

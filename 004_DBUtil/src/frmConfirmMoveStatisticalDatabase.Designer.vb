<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfirmMoveStatisticalDatabase
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfirmMoveStatisticalDatabase))
        Me.groupBoxStatsMoveOptions = New System.Windows.Forms.GroupBox()
        Me.chkDeleteOldStatsData = New System.Windows.Forms.CheckBox()
        Me.optStatsMoveAll = New System.Windows.Forms.RadioButton()
        Me.optStatsMoveCurrentBatches = New System.Windows.Forms.RadioButton()
        Me.optStatsMoveNone = New System.Windows.Forms.RadioButton()
        Me.btYes = New System.Windows.Forms.Button()
        Me.btNo = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btHelp = New System.Windows.Forms.Button()
        Me.groupBoxStatsMoveOptions.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'groupBoxStatsMoveOptions
        '
        resources.ApplyResources(Me.groupBoxStatsMoveOptions, "groupBoxStatsMoveOptions")
        Me.groupBoxStatsMoveOptions.Controls.Add(Me.chkDeleteOldStatsData)
        Me.groupBoxStatsMoveOptions.Controls.Add(Me.optStatsMoveAll)
        Me.groupBoxStatsMoveOptions.Controls.Add(Me.optStatsMoveCurrentBatches)
        Me.groupBoxStatsMoveOptions.Controls.Add(Me.optStatsMoveNone)
        Me.groupBoxStatsMoveOptions.Name = "groupBoxStatsMoveOptions"
        Me.groupBoxStatsMoveOptions.TabStop = False
        '
        'chkDeleteOldStatsData
        '
        resources.ApplyResources(Me.chkDeleteOldStatsData, "chkDeleteOldStatsData")
        Me.chkDeleteOldStatsData.Name = "chkDeleteOldStatsData"
        Me.chkDeleteOldStatsData.UseVisualStyleBackColor = True
        '
        'optStatsMoveAll
        '
        resources.ApplyResources(Me.optStatsMoveAll, "optStatsMoveAll")
        Me.optStatsMoveAll.Checked = True
        Me.optStatsMoveAll.Name = "optStatsMoveAll"
        Me.optStatsMoveAll.TabStop = True
        Me.optStatsMoveAll.UseVisualStyleBackColor = True
        '
        'optStatsMoveCurrentBatches
        '
        resources.ApplyResources(Me.optStatsMoveCurrentBatches, "optStatsMoveCurrentBatches")
        Me.optStatsMoveCurrentBatches.Name = "optStatsMoveCurrentBatches"
        Me.optStatsMoveCurrentBatches.UseVisualStyleBackColor = True
        '
        'optStatsMoveNone
        '
        resources.ApplyResources(Me.optStatsMoveNone, "optStatsMoveNone")
        Me.optStatsMoveNone.Name = "optStatsMoveNone"
        Me.optStatsMoveNone.UseVisualStyleBackColor = True
        '
        'btYes
        '
        resources.ApplyResources(Me.btYes, "btYes")
        Me.btYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.btYes.Name = "btYes"
        Me.btYes.UseVisualStyleBackColor = True
        '
        'btNo
        '
        resources.ApplyResources(Me.btNo, "btNo")
        Me.btNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.btNo.Name = "btNo"
        Me.btNo.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'Label1
        '
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Name = "Label1"
        '
        'btHelp
        '
        resources.ApplyResources(Me.btHelp, "btHelp")
        Me.btHelp.Name = "btHelp"
        Me.btHelp.UseVisualStyleBackColor = True
        '
        'frmConfirmMoveStatisticalDatabase
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btHelp)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btNo)
        Me.Controls.Add(Me.btYes)
        Me.Controls.Add(Me.groupBoxStatsMoveOptions)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfirmMoveStatisticalDatabase"
        Me.groupBoxStatsMoveOptions.ResumeLayout(False)
        Me.groupBoxStatsMoveOptions.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents groupBoxStatsMoveOptions As System.Windows.Forms.GroupBox

    Friend WithEvents chkDeleteOldStatsData As System.Windows.Forms.CheckBox

    Friend WithEvents optStatsMoveAll As System.Windows.Forms.RadioButton
    Friend WithEvents optStatsMoveCurrentBatches As System.Windows.Forms.RadioButton
    Friend WithEvents optStatsMoveNone As System.Windows.Forms.RadioButton
    Friend WithEvents btYes As System.Windows.Forms.Button
    Friend WithEvents btNo As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btHelp As System.Windows.Forms.Button
End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ctlIbmDb2
#Region "Windows Form Designer generated code "
	<System.Diagnostics.DebuggerNonUserCode()> Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub
	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents txtDatabaseName As System.Windows.Forms.TextBox
	Friend WithEvents txtPassword As System.Windows.Forms.TextBox
	Friend WithEvents txtServerName As System.Windows.Forms.TextBox
	Friend WithEvents txtUserID As System.Windows.Forms.TextBox
	Friend WithEvents lblDatabaseName As System.Windows.Forms.Label
	Friend WithEvents lblNote As System.Windows.Forms.Label
	Friend WithEvents lblPassword As System.Windows.Forms.Label
	Friend WithEvents lblServerName As System.Windows.Forms.Label
	Friend WithEvents lblUserID As System.Windows.Forms.Label
	'NOTE: The following procedure is required by the Windows Form Designer
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim tlpDb2Info As System.Windows.Forms.TableLayoutPanel
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlIbmDb2))
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.txtServerName = New System.Windows.Forms.TextBox()
        Me.txtDatabaseName = New System.Windows.Forms.TextBox()
        Me.lblDatabaseName = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.lblUserID = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.lblNote = New System.Windows.Forms.Label()
        tlpDb2Info = New System.Windows.Forms.TableLayoutPanel()
        tlpDb2Info.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpDb2Info
        '
        resources.ApplyResources(tlpDb2Info, "tlpDb2Info")
        tlpDb2Info.Controls.Add(Me.lblServerName, 0, 0)
        tlpDb2Info.Controls.Add(Me.txtServerName, 1, 0)
        tlpDb2Info.Controls.Add(Me.txtDatabaseName, 1, 1)
        tlpDb2Info.Controls.Add(Me.lblDatabaseName, 0, 1)
        tlpDb2Info.Controls.Add(Me.txtPassword, 1, 3)
        tlpDb2Info.Controls.Add(Me.txtUserID, 1, 2)
        tlpDb2Info.Controls.Add(Me.lblUserID, 0, 2)
        tlpDb2Info.Controls.Add(Me.lblPassword, 0, 3)
        tlpDb2Info.Name = "tlpDb2Info"
        '
        'lblServerName
        '
        resources.ApplyResources(Me.lblServerName, "lblServerName")
        Me.lblServerName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblServerName.Name = "lblServerName"
        '
        'txtServerName
        '
        Me.txtServerName.AcceptsReturn = True
        resources.ApplyResources(Me.txtServerName, "txtServerName")
        Me.txtServerName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtServerName.Name = "txtServerName"
        '
        'txtDatabaseName
        '
        Me.txtDatabaseName.AcceptsReturn = True
        resources.ApplyResources(Me.txtDatabaseName, "txtDatabaseName")
        Me.txtDatabaseName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtDatabaseName.Name = "txtDatabaseName"
        '
        'lblDatabaseName
        '
        resources.ApplyResources(Me.lblDatabaseName, "lblDatabaseName")
        Me.lblDatabaseName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDatabaseName.Name = "lblDatabaseName"
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        resources.ApplyResources(Me.txtPassword, "txtPassword")
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPassword.Name = "txtPassword"
        '
        'txtUserID
        '
        Me.txtUserID.AcceptsReturn = True
        resources.ApplyResources(Me.txtUserID, "txtUserID")
        Me.txtUserID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserID.Name = "txtUserID"
        '
        'lblUserID
        '
        resources.ApplyResources(Me.lblUserID, "lblUserID")
        Me.lblUserID.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserID.Name = "lblUserID"
        '
        'lblPassword
        '
        resources.ApplyResources(Me.lblPassword, "lblPassword")
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.Name = "lblPassword"
        '
        'lblNote
        '
        Me.lblNote.Cursor = System.Windows.Forms.Cursors.Default
        resources.ApplyResources(Me.lblNote, "lblNote")
        Me.lblNote.Name = "lblNote"
        '
        'ctlIbmDb2
        '
        Me.Controls.Add(tlpDb2Info)
        Me.Controls.Add(Me.lblNote)
        resources.ApplyResources(Me, "$this")
        Me.Name = "ctlIbmDb2"
        tlpDb2Info.ResumeLayout(False)
        tlpDb2Info.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
#End Region 
End Class

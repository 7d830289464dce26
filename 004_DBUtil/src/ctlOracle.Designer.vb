<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class ctlOracle

  'UserControl overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
    If Disposing Then
      If Not components Is Nothing Then
        components.Dispose()
      End If
    End If
    MyBase.Dispose(Disposing)
  End Sub

  'Required by the Component Designer
  Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Component Designer
	'It can be modified using the Component Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()>
	Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ctlOracle))
    Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
    Me.txtPassword = New System.Windows.Forms.TextBox()
    Me.txtServiceName = New System.Windows.Forms.TextBox()
    Me.txtUserID = New System.Windows.Forms.TextBox()
    Me.lblNote = New System.Windows.Forms.Label()
    Me.lblPassword = New System.Windows.Forms.Label()
    Me.lblServiceName = New System.Windows.Forms.Label()
    Me.lblUserID = New System.Windows.Forms.Label()
    Me.tlpOracleInfo = New System.Windows.Forms.TableLayoutPanel()
    Me.tlpOracleInfo.SuspendLayout()
    Me.SuspendLayout()
    '
    'txtPassword
    '
    Me.txtPassword.AcceptsReturn = True
    resources.ApplyResources(Me.txtPassword, "txtPassword")
    Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtPassword.Name = "txtPassword"
    '
    'txtServiceName
    '
    Me.txtServiceName.AcceptsReturn = True
    resources.ApplyResources(Me.txtServiceName, "txtServiceName")
    Me.txtServiceName.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtServiceName.Name = "txtServiceName"
    '
    'txtUserID
    '
    Me.txtUserID.AcceptsReturn = True
    resources.ApplyResources(Me.txtUserID, "txtUserID")
    Me.txtUserID.Cursor = System.Windows.Forms.Cursors.IBeam
    Me.txtUserID.Name = "txtUserID"
    '
    'lblNote
    '
    Me.lblNote.Cursor = System.Windows.Forms.Cursors.Default
    resources.ApplyResources(Me.lblNote, "lblNote")
    Me.lblNote.Name = "lblNote"
    '
    'lblPassword
    '
    resources.ApplyResources(Me.lblPassword, "lblPassword")
    Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblPassword.Name = "lblPassword"
    '
    'lblServiceName
    '
    resources.ApplyResources(Me.lblServiceName, "lblServiceName")
    Me.lblServiceName.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblServiceName.Name = "lblServiceName"
    '
    'lblUserID
    '
    resources.ApplyResources(Me.lblUserID, "lblUserID")
    Me.lblUserID.Cursor = System.Windows.Forms.Cursors.Default
    Me.lblUserID.Name = "lblUserID"
    '
    'tlpOracleInfo
    '
    resources.ApplyResources(Me.tlpOracleInfo, "tlpOracleInfo")
    Me.tlpOracleInfo.Controls.Add(Me.lblPassword, 0, 2)
    Me.tlpOracleInfo.Controls.Add(Me.txtServiceName, 1, 0)
    Me.tlpOracleInfo.Controls.Add(Me.txtPassword, 1, 2)
    Me.tlpOracleInfo.Controls.Add(Me.txtUserID, 1, 1)
    Me.tlpOracleInfo.Controls.Add(Me.lblUserID, 0, 1)
    Me.tlpOracleInfo.Controls.Add(Me.lblServiceName, 0, 0)
    Me.tlpOracleInfo.Name = "tlpOracleInfo"
    '
    'ctlOracle
    '
    Me.Controls.Add(Me.tlpOracleInfo)
    Me.Controls.Add(Me.lblNote)
    resources.ApplyResources(Me, "$this")
    Me.Name = "ctlOracle"
    Me.tlpOracleInfo.ResumeLayout(False)
    Me.tlpOracleInfo.PerformLayout()
    Me.ResumeLayout(False)

  End Sub
  Public ToolTip1 As System.Windows.Forms.ToolTip
  Friend WithEvents txtPassword As System.Windows.Forms.TextBox
  Friend WithEvents txtServiceName As System.Windows.Forms.TextBox
  Friend WithEvents txtUserID As System.Windows.Forms.TextBox
  Friend WithEvents lblNote As System.Windows.Forms.Label
  Friend WithEvents lblPassword As System.Windows.Forms.Label
  Friend WithEvents lblServiceName As System.Windows.Forms.Label
    Friend WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents tlpOracleInfo As System.Windows.Forms.TableLayoutPanel
End Class

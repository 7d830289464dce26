<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataArchitecture
#Region "Windows Form Designer generated code "
	Private components As System.ComponentModel.IContainer

	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
			If Not m_oDbMove Is Nothing Then
				m_oDbMove.Dispose()
				m_oDbMove = Nothing
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		Me.components = New System.ComponentModel.Container
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDataArchitecture))
		Me.ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.btnCancel = New System.Windows.Forms.Button
		Me.txtMsg = New System.Windows.Forms.TextBox
		Me.lblCaption = New System.Windows.Forms.Label
		Me.pnlProgressMessage = New System.Windows.Forms.Panel
		Me.pnlProgressMessage.SuspendLayout()
		Me.SuspendLayout()
		Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
		resources.ApplyResources(Me.btnCancel, "btnCancel")
		Me.btnCancel.ForeColor = System.Drawing.SystemColors.ControlText
		Me.btnCancel.Name = "btnCancel"
		Me.btnCancel.UseVisualStyleBackColor = True
		Me.txtMsg.AcceptsReturn = True
		Me.txtMsg.BackColor = System.Drawing.SystemColors.ScrollBar
		resources.ApplyResources(Me.txtMsg, "txtMsg")
		Me.txtMsg.ForeColor = System.Drawing.SystemColors.WindowText
		Me.txtMsg.HideSelection = False
		Me.txtMsg.Name = "txtMsg"
		resources.ApplyResources(Me.lblCaption, "lblCaption")
		Me.lblCaption.BackColor = System.Drawing.SystemColors.Control
		Me.lblCaption.FlatStyle = System.Windows.Forms.FlatStyle.System
		Me.lblCaption.ForeColor = System.Drawing.SystemColors.ControlText
		Me.lblCaption.Name = "lblCaption"
		Me.pnlProgressMessage.Controls.Add(Me.txtMsg)
		resources.ApplyResources(Me.pnlProgressMessage, "pnlProgressMessage")
		Me.pnlProgressMessage.Name = "pnlProgressMessage"
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.BackColor = System.Drawing.SystemColors.Control
		Me.Controls.Add(Me.pnlProgressMessage)
		Me.Controls.Add(Me.btnCancel)
		Me.Controls.Add(Me.lblCaption)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "frmDataArchitecture"
		Me.ShowInTaskbar = False
		Me.pnlProgressMessage.ResumeLayout(False)
		Me.pnlProgressMessage.PerformLayout()
		Me.ResumeLayout(False)
		Me.PerformLayout()
	End Sub
	Public WithEvents btnCancel As System.Windows.Forms.Button
	Public WithEvents txtMsg As System.Windows.Forms.TextBox
	Public WithEvents lblCaption As System.Windows.Forms.Label
	Public ToolTip1 As System.Windows.Forms.ToolTip
	Friend WithEvents pnlProgressMessage As System.Windows.Forms.Panel
#End Region 
End Class

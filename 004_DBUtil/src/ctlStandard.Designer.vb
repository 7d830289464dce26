<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlStandard
#Region "Windows Form Designer generated code "
	
	' Clean up any resources being used.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
            If Not components Is Nothing Then components.Dispose()
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
	Public ToolTip1 As System.Windows.Forms.ToolTip
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		components = New System.ComponentModel.Container
		ToolTip1 = New System.Windows.Forms.ToolTip(components)
		Me.SuspendLayout()
		' 
		'ctlStandard
		'
		Me.Name = "ctlStandard"
		Me.Size = New System.Drawing.Size(524, 240)
		Me.ResumeLayout(False)
	End Sub
#End Region 
End Class

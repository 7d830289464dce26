Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Public WithEvents lblSupSequenceNumber As System.Windows.Forms.Label
    Public WithEvents frmSupSequenceNumber As System.Windows.Forms.GroupBox
    Public WithEvents btnSupBatchIDChange As System.Windows.Forms.Button
    Public WithEvents txtSupUniqueBatchID As System.Windows.Forms.TextBox
    Public WithEvents lblSupExternalBatchID As System.Windows.Forms.Label
    Public WithEvents frmSupBatchID As System.Windows.Forms.GroupBox
    Public WithEvents btnSupDocIDChange As System.Windows.Forms.Button
    Public WithEvents txtSupUniqueDocID As System.Windows.Forms.TextBox
    Public WithEvents lblSupUniqueID As System.Windows.Forms.Label
    Public WithEvents frmSupDocumentID As System.Windows.Forms.GroupBox
    Public WithEvents _frmTab_5 As System.Windows.Forms.Panel
    Public WithEvents _tabMain_TabPage5 As System.Windows.Forms.TabPage
    Public WithEvents tabMain As System.Windows.Forms.TabControl
    Public WithEvents lblSelectedItems As System.Windows.Forms.Label
    Public WithEvents lblLabelSelectedItems As System.Windows.Forms.Label
    Public WithEvents lblTotalItems As System.Windows.Forms.Label
    Public WithEvents lblLabelTotalItems As System.Windows.Forms.Label
    Public WithEvents frmTab As System.Windows.Forms.TabControl
    Public WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuAbout As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mnuHelp As System.Windows.Forms.ToolStripMenuItem
    Public WithEvents mainMenu As System.Windows.Forms.MenuStrip
End Class

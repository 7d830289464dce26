Partial Class frmMain
    Inherits System.Windows.Forms.Form

    Private Shared ReadOnly cs_strActivatePassword As String = "ACTIVATE_PASSWORD_PLACEHOLDER"

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(Disposing)
    End Sub
    Public WithEvents btnHelp As System.Windows.Forms.Button
    Public WithEvents ctlIbmDb2 As DBUtil.ctlIbmDb2
    Public WithEvents ctlOracle As DBUtil.ctlOracle
    Public WithEvents ctlSqlServer As DBUtil.ctlSqlServer
    Public WithEvents ctlStandard As DBUtil.ctlStandard
    Public WithEvents optDBIbmDb2 As System.Windows.Forms.RadioButton
    Public WithEvents optDBOracle As System.Windows.Forms.RadioButton
    Public WithEvents btnDBApply As System.Windows.Forms.Button
    Public WithEvents optDBSqlServer As System.Windows.Forms.RadioButton
    Public WithEvents optDBStandard As System.Windows.Forms.RadioButton
    Public WithEvents frmDBConfig As System.Windows.Forms.GroupBox
    Public WithEvents _frmTab_0 As System.Windows.Forms.Panel
    Public WithEvents _tabMain_TabPage0 As System.Windows.Forms.TabPage
    Public WithEvents btnSBBrowse As System.Windows.Forms.Button
    Public WithEvents txtSBUserName As System.Windows.Forms.TextBox
    Public WithEvents btnSecurityApply As System.Windows.Forms.Button
    Public WithEvents txtSBDomain As System.Windows.Forms.TextBox
    Public WithEvents txtSBPassword As System.Windows.Forms.TextBox
    Public WithEvents chkEnableSecurityBoost As System.Windows.Forms.CheckBox
    Public WithEvents lblSBDomain As System.Windows.Forms.Label
    Public WithEvents lblSBPassword As System.Windows.Forms.Label
    Public WithEvents lblSBUserID As System.Windows.Forms.Label
    Public WithEvents frmSetupInformation As System.Windows.Forms.GroupBox
    Public WithEvents _frmTab_1 As System.Windows.Forms.Panel
    Public WithEvents _tabMain_TabPage1 As System.Windows.Forms.TabPage
    Public WithEvents txtSiteName As System.Windows.Forms.TextBox
    Public WithEvents txtSiteGUID As System.Windows.Forms.TextBox
    Public WithEvents txtSiteID As System.Windows.Forms.TextBox
    Public WithEvents btnChangeSiteID As System.Windows.Forms.Button
    Public WithEvents lblSiteName As System.Windows.Forms.Label
    Public WithEvents lblSiteGUID As System.Windows.Forms.Label
    Public WithEvents lblSiteID As System.Windows.Forms.Label
    Public WithEvents frmSiteInformation As System.Windows.Forms.GroupBox
    Public WithEvents btnChangeStationID As System.Windows.Forms.Button
    Public WithEvents txtStationID As System.Windows.Forms.TextBox
    Public WithEvents lblStationID As System.Windows.Forms.Label
    Public WithEvents frmStationInformation As System.Windows.Forms.GroupBox
    Public WithEvents _frmTab_2 As System.Windows.Forms.Panel
    Public WithEvents _tabMain_TabPage2 As System.Windows.Forms.TabPage
    Public WithEvents btnEdit As System.Windows.Forms.Button
    Public WithEvents lstBIE As System.Windows.Forms.ListView
    Public WithEvents _frmTab_3 As System.Windows.Forms.Panel
    Public WithEvents _tabMain_TabPage3 As System.Windows.Forms.TabPage
    Public WithEvents optTypeAll As System.Windows.Forms.RadioButton
    Public WithEvents optTypeSystem As System.Windows.Forms.RadioButton
    Public WithEvents optTypeBatch As System.Windows.Forms.RadioButton
    Public WithEvents frTypes As System.Windows.Forms.GroupBox
    Public WithEvents btnRepair As System.Windows.Forms.Button
    Public WithEvents btnSelectAll As System.Windows.Forms.Button
    Public WithEvents btnCompact As System.Windows.Forms.Button
    Public WithEvents btnUnSelectAll As System.Windows.Forms.Button
    Public WithEvents lstDBInfo As System.Windows.Forms.ListView
    Public WithEvents _frmTab_4 As System.Windows.Forms.Panel
    Public WithEvents _tabMain_TabPage4 As System.Windows.Forms.TabPage
    Public WithEvents btnSupSequenceNumberChange As System.Windows.Forms.Button
    Public WithEvents txtSupSequenceNumber As System.Windows.Forms.TextBox
End Class

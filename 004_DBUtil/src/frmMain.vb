Option Strict Off
Option Explicit On

#Disable Warning IDE1006 ' Naming Styles
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmMain
#Enable Warning IDE1006 ' Naming Styles
	Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "
	''' <summary>
	''' Holds designer-created components that are not controls; it is a field rather than a local
	''' so that the form can dispose them along with itself.
	''' </summary>
	Private components As System.ComponentModel.IContainer
	Public toolTip As System.Windows.Forms.ToolTip
	Friend WithEvents NameColumn As System.Windows.Forms.ColumnHeader
	Friend WithEvents TypeColumn As System.Windows.Forms.ColumnHeader
	Friend WithEvents LocationColumn As System.Windows.Forms.ColumnHeader
	Friend WithEvents BatchNameColumn As System.Windows.Forms.ColumnHeader
	Friend WithEvents BatchClassColumn As System.Windows.Forms.ColumnHeader
	Friend WithEvents QueueColumn As System.Windows.Forms.ColumnHeader
	Friend WithEvents StatusColumn As System.Windows.Forms.ColumnHeader
	Friend WithEvents lblSiteInfo As System.Windows.Forms.Label
	Friend WithEvents lblStation As System.Windows.Forms.Label
	Friend WithEvents ltpSecBoostInfo As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents tlpTotalAndSelectedItems As System.Windows.Forms.TableLayoutPanel
	Friend WithEvents chkbUSGCBCompliant As System.Windows.Forms.CheckBox
	Friend WithEvents tabDatabases As System.Windows.Forms.TabControl
	Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
	Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
	Friend WithEvents optUseSeparateDatabase As System.Windows.Forms.RadioButton
	Friend WithEvents optUseSystemDatabase As System.Windows.Forms.RadioButton
	Friend WithEvents groupBoxStatsDatabaseConfiguration As System.Windows.Forms.GroupBox
	Friend WithEvents chkProtectBatchImageFolder As System.Windows.Forms.CheckBox
	Friend WithEvents Label1 As System.Windows.Forms.Label
	Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
	Friend WithEvents chkLinkedUserOnly As System.Windows.Forms.CheckBox
#End Region

    ''' <summary>
    ''' A class-level Const without an access modifier is Private, so this help ID can only be used
    ''' inside frmMain.
    ''' </summary>
    Const cm_ndatabasetab_StatisticDB_HelpID As Integer = 163953 ' HELP_CONTEXT ID = 163953 for Help Link
    ''' <summary>
    ''' Boolean fields start as False, so every flag from here to m_bNeedLinkedUserOnlyApply is off
    ''' until code sets it.
    ''' </summary>
    Private bValidateSBTab As Boolean
    Private bSupportTab As Boolean
    Private bValidatingTab As Boolean
    Private m_bBatchStorageOptionEnabled As Boolean
    Private m_bIsInstallingDatabase As Boolean
    Private m_bIsRemoteSiteInstallation As Boolean
    Private m_bNeedSBApply As Boolean
    Private m_bNeedUSCGBCompiantApply As Boolean
    Private m_bNeedLinkedUserOnlyApply As Boolean

    ''' <summary>
    ''' Until it is assigned, this holds the enum's zero value, which is not necessarily one of its
    ''' named members.
    ''' </summary>
    Private m_eStatsMoveOption As frmDataArchitecture.StatsMoveOptions
    ''' <summary>
    ''' Starts as False, like the other Boolean flags.
    ''' </summary>
    Private m_bDeleteOldStatsData As Boolean
End Class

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
	''' <summary>
	''' The tooltip is Public, unlike the Friend controls below, so code outside the assembly can
	''' also reach it.
	''' </summary>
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
	''' <summary>
	''' TabPage2 is the page of tabDatabases that btnHelp_Click ties to the statistics database help
	''' ID, and InitializeTabs enables it only once a database is installed.
	''' </summary>
	Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
	Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
	''' <summary>
	''' InitializeTabs sets optUseSeparateDatabase and optUseSystemDatabase to opposite values, and
	''' only optUseSeparateDatabase enables groupBoxStatsDatabaseConfiguration.
	''' </summary>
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
    ''' <summary>
    ''' SB_Changed sets this flag, chkbUSGCBCompliant_CheckedChanged sets the next one, and
    ''' chkLinkedUserOnly_CheckedChanged sets the last one, so each kind of security edit is
    ''' recorded separately even though all three share btnSecurityApply.
    ''' </summary>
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

    ''' <summary>
    ''' Opens the configured database. True when it cannot be reached: the reason has been shown and the
    ''' program ends. Without an installed database there is nothing to reach, and the database tab
    ''' installs one.
    ''' </summary>
    Public Function VerifyConnection() As Boolean
        ' The value is recomputed from the configuration on every call, so it always reflects
        ' whether a database exists right now. Returning False lets startup carry on to the
        ' install path.
        IsInstallingDatabase = Not GetIDorvolinConfig().IsDatabaseInstalled
        If IsInstallingDatabase Then
            Return False
        End If
        Try
            ' Constructing the admin client is the connection test; any exception it throws lands
            ' in the Catch.
            g_oBatchCatDBAdmin = New BatchCatDbClientRtc(True)
            Return False
        Catch ex As Exception
            ' Inside a Catch block the Err object carries the number of the caught exception, so
            ' the message shows both the number and the text.
            ShowMsgBox(String.Format(My.Resources.BatchCatErr, Err.Number, ex.Message), MsgBoxStyle.Critical)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Fills the tabs from the configuration; the tabs that read the database stay disabled until one is
    ''' installed, and the support tab shows only with /SupportTab.
    ''' </summary>
    Private Sub InitializeTabs()
        ' The configuration is fetched once here and reused for every control and flag below.
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()

        ' Without the support switch the page is removed outright rather than disabled, so it
        ' cannot be reached at all.
        If Not SupportTab Then
            tabMain.TabPages.Remove(_tabMain_TabPage5)
        End If

        ' Each server-based control is given the configuration, whichever DBMS is current, so all
        ' of them hold values if the user switches options.
        ctlSqlServer.Init(oConfig)
        ctlOracle.Init(oConfig)
        ctlIbmDb2.Init(oConfig)
        ' Order matters: Oracle and IBM DB2 are tested by their own flags first, then SQL Server
        ' by DataArchitecture. Anything else falls back to the standard database.
        If oConfig.IsDBMSOracle Then
            optDBOracle.Checked = True
        ElseIf oConfig.IsDBMSIbmDb2 Then
            optDBIbmDb2.Checked = True
        ElseIf oConfig.DataArchitecture = Galtarix.IObroVia.Constants.DbmsSqlServer Then
            optDBSqlServer.Checked = True
        Else
            optDBStandard.Checked = True
        End If

        ctlStatsSqlServer.cboDBServerName.Text = oConfig.StatsSqlServerInstance
        ctlStatsSqlServer.txtDBDatabaseName.Text = oConfig.StatsSqlDatabase
        ' Both radio buttons are set explicitly, so the authentication choice never depends on
        ' which one the designer checked.
        ctlStatsSqlServer.optDBSqlServerAuth.Checked = oConfig.StatsSqlAuthentication
        ctlStatsSqlServer.optDBWindowsAuth.Checked = Not oConfig.StatsSqlAuthentication
        ctlStatsSqlServer.txtDBAuthLoginID.Text = oConfig.StatsSqlUserID
        ctlStatsOracle.txtServiceName.Text = oConfig.StatsOracleServiceName
        ctlStatsOracle.txtUserID.Text = oConfig.StatsOracleUserID
        ctlStatsIbmDb2.txtServerName.Text = oConfig.StatsIbmDb2Server
        ctlStatsIbmDb2.txtDatabaseName.Text = oConfig.StatsIbmDb2Database
        ctlStatsIbmDb2.txtUserID.Text = oConfig.StatsIbmDb2UserID
        ' If the statistics are configured for neither Oracle nor IBM DB2, the SQL Server option
        ' is chosen.
        If oConfig.StatsIsDBMSOracle Then
            optStatsOracle.Checked = True
        ElseIf oConfig.StatsIsDBMSIbmDb2 Then
            optStatsIbmDb2.Checked = True
        Else
            optStatsSqlServer.Checked = True
        End If
        ' Setting these options raises optStats_CheckedChanged, which recomputes the statistics
        ' apply button from the values just loaded.
        optUseSeparateDatabase.Checked = oConfig.StatsUseSeparateDB
        optUseSystemDatabase.Checked = Not oConfig.StatsUseSeparateDB

        ' The loop starts at index 1, so the first page stays usable with no database installed;
        ' there the user picks and installs one. With five pages, pages 1 to 4 follow the install
        ' state.
        For nPage As Integer = 1 To tabMain.TabPages.Count - 1
            tabMain.TabPages(nPage).Enabled = oConfig.IsDatabaseInstalled
        Next
        TabPage2.Enabled = oConfig.IsDatabaseInstalled
        If oConfig.IsDatabaseInstalled Then
            InitSBInfo()
            InitBIETab(Nothing)
            InitDBInfoTab()
            ' Page 4 is only available for the standard and SQL Server system databases, not for
            ' Oracle or IBM DB2.
            _tabMain_TabPage4.Enabled = optDBStandard.Checked Or optDBSqlServer.Checked
        End If

        ' Loading the settings raised the change events; only the user's edits count from here.
        btnDBApply.Enabled = IsInstallingDatabase
        btnChangeSiteID.Enabled = False
    End Sub

    ''' <summary>
    ''' Reads the site from the logged-in session into the three text boxes.
    ''' </summary>
    Private Sub GetSiteInfo()
        Dim oSiteInfo As AbsSiteInfo = AbsLogin.SiteInfo
        txtSiteName.Text = oSiteInfo.SiteName
        txtSiteID.Text = CStr(oSiteInfo.SiteID)
        txtSiteGUID.Text = oSiteInfo.SiteGUID
        ' Writing txtSiteID raises txtSiteID_TextChanged, which enables the button, so it is
        ' switched off again after loading.
        btnChangeSiteID.Enabled = False
    End Sub

    Private Function IsRemoteSite() As Boolean
        Return IsRemoteSiteInstallation
    End Function

    ''' <summary>
    ''' The statistics apply button is on while the chosen place of the statistics differs from the
    ''' configured one.
    ''' </summary>
    Private Sub UpdateBtnStatsDBApply()
        ' The connection group only matters for a separate database, so it is greyed out while the
        ' system database is chosen.
        groupBoxStatsDatabaseConfiguration.Enabled = optUseSeparateDatabase.Checked
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        If Not oConfig.IsDatabaseInstalled Then
            btnStatsDbApply.Enabled = False
        ElseIf optUseSystemDatabase.Checked Then
            ' When the system database is chosen, there is something to apply only if the
            ' configuration still stores the statistics separately.
            btnStatsDbApply.Enabled = oConfig.StatsUseSeparateDB
        ElseIf Not oConfig.StatsUseSeparateDB Then
            ' A separate database is chosen while the configuration uses the system database, so
            ' the place differs whatever the fields hold.
            btnStatsDbApply.Enabled = True
        ElseIf optStatsSqlServer.Checked Then
            ' Server and database names are trimmed and compared without regard to case. For
            ' example, " srv1 " against a configured "SRV1" counts as unchanged. The login and
            ' authentication fields do not affect the button.
            btnStatsDbApply.Enabled = Not oConfig.StatsIsDBMSSqlServer OrElse
                StrComp(Trim(ctlStatsSqlServer.cboDBServerName.Text), oConfig.StatsSqlServerInstance, CompareMethod.Text) <> 0 OrElse
                StrComp(Trim(ctlStatsSqlServer.txtDBDatabaseName.Text), oConfig.StatsSqlDatabase, CompareMethod.Text) <> 0
        ElseIf optStatsOracle.Checked Then
            ' For Oracle the trimmed service name and user ID are compared with plain <>, so a
            ' change in case alone enables the button.
            btnStatsDbApply.Enabled = Not oConfig.StatsIsDBMSOracle OrElse
                Trim(ctlStatsOracle.txtServiceName.Text) <> oConfig.StatsOracleServiceName OrElse
                Trim(ctlStatsOracle.txtUserID.Text) <> oConfig.StatsOracleUserID
        Else
            ' IBM DB2 is the remaining choice; its server and database names are compared
            ' case-sensitively after trimming.
            btnStatsDbApply.Enabled = Not oConfig.StatsIsDBMSIbmDb2 OrElse
                Trim(ctlStatsIbmDb2.txtServerName.Text) <> oConfig.StatsIbmDb2Server OrElse
                Trim(ctlStatsIbmDb2.txtDatabaseName.Text) <> oConfig.StatsIbmDb2Database
        End If
    End Sub

    ''' <summary>
    ''' Installs the database of the chosen kind when none is installed yet, else moves the data to the
    ''' chosen configuration or changes it in place. False when nothing was changed.
    ''' </summary>
    Private Function ApplyDbChanges() As Boolean
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        Dim bResult As Boolean
        ' This is set before the branch so that InitializeTabs, called after an install, sees the
        ' install state when it sets btnDBApply.
        IsInstallingDatabase = Not oConfig.IsDatabaseInstalled
        ' The Finally block restores the cursor even when an Install or ApplyChanges call throws.
        ' Those exceptions are not caught here and go to the caller.
        Cursor = Cursors.WaitCursor
        Try
            If IsInstallingDatabase Then
                ' Oracle is the fallback branch, so it runs whenever none of the other three
                ' options is checked.
                If optDBStandard.Checked Then
                    ctlStandard.Install(oConfig, chkbUSGCBCompliant.Checked)
                ElseIf optDBSqlServer.Checked Then
                    ctlSqlServer.Install(oConfig, chkbUSGCBCompliant.Checked)
                ElseIf optDBIbmDb2.Checked Then
                    ctlIbmDb2.Install(oConfig, chkbUSGCBCompliant.Checked)
                Else
                    ctlOracle.Install(oConfig, chkbUSGCBCompliant.Checked)
                End If
                ' After an install, the admin client is connected to the new database, and the
                ' site fields and all tabs are reloaded from it.
                g_oBatchCatDBAdmin = New BatchCatDbClientRtc(True)
                GetSiteInfo()
                InitializeTabs()
                bResult = True
            ElseIf optDBStandard.Checked Then
                bResult = ctlStandard.ApplyChanges(oConfig)
            ElseIf optDBSqlServer.Checked Then
                bResult = ctlSqlServer.ApplyChanges(oConfig)
            ElseIf optDBIbmDb2.Checked Then
                bResult = ctlIbmDb2.ApplyChanges(oConfig)
            Else
                bResult = ctlOracle.ApplyChanges(oConfig)
            End If
            ' Only a successful apply or install turns the button off. On False it stays on so the
            ' user can try again.
            If bResult Then
                btnDBApply.Enabled = False
            End If
            Return bResult
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Moves the statistics back into the system database, or to the chosen separate one, with the
    ''' options confirmed in frmConfirmMoveStatisticalDatabase.
    ''' </summary>
    Private Sub ApplyStatsDbChanges()
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        ' Moving back into the system database goes through the standard control. The move option
        ' and delete flag are passed exactly as the fields hold them when this runs.
        If optUseSystemDatabase.Checked Then
            ctlStandard.ApplyStatsChanges(oConfig, m_eStatsMoveOption, m_bDeleteOldStatsData)
        ElseIf optStatsSqlServer.Checked Then
            ctlStatsSqlServer.ApplyStatsChanges(oConfig, m_eStatsMoveOption, m_bDeleteOldStatsData)
        ElseIf optStatsOracle.Checked Then
            ctlStatsOracle.ApplyStatsChanges(oConfig, m_eStatsMoveOption, m_bDeleteOldStatsData)
        Else
            ctlStatsIbmDb2.ApplyStatsChanges(oConfig, m_eStatsMoveOption, m_bDeleteOldStatsData)
        End If
    End Sub

    ''' <summary>
    ''' The standard database has nothing to check. The other controls report problems from their
    ''' own ValidateInputs, since this Sub returns no result.
    ''' </summary>
    Private Sub ValidateDBInputs()
        If optDBSqlServer.Checked Then
            ctlSqlServer.ValidateInputs()
        ElseIf optDBIbmDb2.Checked Then
            ctlIbmDb2.ValidateInputs()
        ElseIf optDBOracle.Checked Then
            ctlOracle.ValidateInputs()
        End If
    End Sub

    ''' <summary>
    ''' An enabled Security Boost needs its account.
    ''' </summary>
    Private Sub ValidateSBInputs()
        ' Trim makes a name of only spaces count as empty.
        If chkEnableSecurityBoost.Checked AndAlso Trim(txtSBUserName.Text).Length = 0 Then
            ' Focus moves before the throw, so whoever catches the exception leaves the user in
            ' the field to fix.
            txtSBUserName.Focus()
            Throw New SecurityBoostInputException(My.Resources.DbEnterLoginID)
        End If
    End Sub

    ''' <summary>
    ''' Both list views use the same two labels, so the counts always show whichever list called
    ''' last.
    ''' </summary>
    Private Sub SetListSelectedItemsCount(ByVal lstList As ListView)
        lblTotalItems.Text = CStr(lstList.Items.Count)
        lblSelectedItems.Text = CStr(lstList.SelectedItems.Count)
    End Sub

    Private Sub SetButtons()
        ' All four actions need at least one row, so an empty list disables every one of them.
        Dim bHasItems As Boolean = lstDBInfo.Items.Count > 0
        btnSelectAll.Enabled = bHasItems
        btnUnSelectAll.Enabled = bHasItems
        btnCompact.Enabled = bHasItems
        btnRepair.Enabled = bHasItems
    End Sub

    Private Sub InitBIETab(ByVal oBatchInfoEditor As BatchInfoEditor)
        ' InitializeTabs passes Nothing, so a new editor is created for that first load.
        If oBatchInfoEditor Is Nothing Then
            oBatchInfoEditor = New BatchInfoEditor
        End If
        oBatchInfoEditor.LoadBatches(lstBIE)
        ' Editing needs at least one listed batch.
        btnEdit.Enabled = lstBIE.Items.Count > 0
        SetListSelectedItemsCount(lstBIE)
    End Sub

    ''' <summary>
    ''' Lists the databases of the chosen type: the system database (S) and each batch (B), whose data
    ''' the system database holds.
    ''' </summary>
    Private Sub InitDBInfoTab()
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        ' The list is cleared first, so switching the type filter never leaves rows from the
        ' previous filter.
        lstDBInfo.Items.Clear()
        ' The system row appears for "All" and "System". Its subitems fill the type column with
        ' "S" and the location column with the server.
        If Not optTypeBatch.Checked Then
            lstDBInfo.Items.Add(oConfig.DatabaseName).SubItems.AddRange(New String() {"S", oConfig.DatabaseServer})
        End If
        ' Batch rows appear for "All" and "Batch". They use the same server as the system
        ' database.
        If Not optTypeSystem.Checked Then
            ' This is a short-lived client, separate from g_oBatchCatDBAdmin, and Using disposes
            ' it once the batches are listed.
            Using oBatchCat As New BatchCatDbClientRtc
                For Each oRow As BCDBCom.BatchCatalogRow In oBatchCat.GetBatches()
                    Dim oItem As ListViewItem = lstDBInfo.Items.Add(oRow.BatchName)
                    oItem.SubItems.AddRange(New String() {"B", oConfig.DatabaseServer})
                    ' The Tag keeps the batch's external ID; the system row has no Tag.
                    oItem.Tag = oRow.ExternalBatchID
                Next
            End Using
        End If
        SetListSelectedItemsCount(lstDBInfo)
        SetButtons()
    End Sub

    ''' <summary>
    ''' The handler runs for the option being unchecked and for the one being checked. Only the
    ''' chosen database's control is left visible, and any switch, including the one during loading,
    ''' turns the apply button on.
    ''' </summary>
    Private Sub optDB_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles optDBStandard.CheckedChanged, optDBSqlServer.CheckedChanged, optDBIbmDb2.CheckedChanged, optDBOracle.CheckedChanged
        ctlStandard.Visible = optDBStandard.Checked
        ctlSqlServer.Visible = optDBSqlServer.Checked
        ctlIbmDb2.Visible = optDBIbmDb2.Checked
        ctlOracle.Visible = optDBOracle.Checked
        btnDBApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The standard control is not among these handlers, so its edits do not enable btnDBApply
    ''' through this path.
    ''' </summary>
    Private Sub ctlDB_ConfigurationChanged() Handles ctlSqlServer.ConfigurationChanged, ctlIbmDb2.ConfigurationChanged, ctlOracle.ConfigurationChanged
        btnDBApply.Enabled = True
    End Sub

    ''' <summary>
    ''' The place options (system or separate) are handled here too, so switching them updates the
    ''' group box and the apply button through UpdateBtnStatsDBApply.
    ''' </summary>
    Private Sub optStats_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles optStatsSqlServer.CheckedChanged, optStatsIbmDb2.CheckedChanged, optStatsOracle.CheckedChanged, optUseSystemDatabase.CheckedChanged, optUseSeparateDatabase.CheckedChanged
        ctlStatsSqlServer.Visible = optStatsSqlServer.Checked
        ctlStatsOracle.Visible = optStatsOracle.Checked
        ctlStatsIbmDb2.Visible = optStatsIbmDb2.Checked
        UpdateBtnStatsDBApply()
    End Sub

    Private Sub ctlStats_ConfigurationChanged() Handles ctlStatsOracle.ConfigurationChanged, ctlStatsIbmDb2.ConfigurationChanged
        UpdateBtnStatsDBApply()
    End Sub

    Private Sub btnStatsDbApply_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles btnStatsDbApply.Click
        Try
            ' Inputs are only checked when a separate database is chosen. Moving back to the
            ' system database skips validation.
            If optUseSeparateDatabase.Checked Then
                If optStatsSqlServer.Checked Then
                    ctlStatsSqlServer.ValidateInputs()
                ElseIf optStatsOracle.Checked Then
                    ctlStatsOracle.ValidateInputs()
                Else
                    ctlStatsIbmDb2.ValidateInputs()
                End If
            End If
            VerifyDatabaseTabChanges()
        Catch ex As DbInputsInvalidException
        Catch ex As DatabaseMoveException
        Catch ex As OperationCanceledException
            ' The form's own title is used as the caption of the message box.
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Catch ex As Runtime.InteropServices.COMException
            ' COM errors are logged with the Err number set by the Catch.
            LogError(Err.Number, "frmMain.btnStatsDbApply_Click", 0, ex.Message, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each switch raises this twice, once for the option losing its check and once for the one
    ''' gaining it. The Checked test makes the list reload only once.
    ''' </summary>
    Private Sub optType_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles optTypeAll.CheckedChanged, optTypeBatch.CheckedChanged, optTypeSystem.CheckedChanged
        ' The designer checks the first option before the window exists; InitializeTabs fills the list then.
        If IsHandleCreated AndAlso CType(eventSender, RadioButton).Checked AndAlso GetIDorvolinConfig().IsDatabaseInstalled Then
            InitDBInfoTab()
        End If
    End Sub

    ''' <summary>
    ''' A click on chkProtectBatchImageFolder raises both CheckedChanged and CheckStateChanged;
    ''' setting the same two values twice has no further effect.
    ''' </summary>
    Private Sub SB_Changed(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtSBUserName.TextChanged, txtSBPassword.TextChanged, txtSBDomain.TextChanged, chkProtectBatchImageFolder.CheckedChanged, chkProtectBatchImageFolder.CheckStateChanged
        btnSecurityApply.Enabled = True
        m_bNeedSBApply = True
    End Sub

    ''' <summary>
    ''' Shares btnSecurityApply with the Security Boost fields but sets its own flag.
    ''' </summary>
    Private Sub chkbUSGCBCompliant_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkbUSGCBCompliant.CheckedChanged
        btnSecurityApply.Enabled = True
        m_bNeedUSCGBCompiantApply = True
    End Sub

    ''' <summary>
    ''' Like the compliance box, it enables the shared apply button and records its own pending
    ''' change.
    ''' </summary>
    Private Sub chkLinkedUserOnly_CheckedChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles chkLinkedUserOnly.CheckedChanged
        btnSecurityApply.Enabled = True
        m_bNeedLinkedUserOnlyApply = True
    End Sub

    ''' <summary>
    ''' Any change enables the button, including one made by code, which is why GetSiteInfo and
    ''' InitializeTabs turn it off afterwards.
    ''' </summary>
    Private Sub txtSiteID_TextChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtSiteID.TextChanged
        btnChangeSiteID.Enabled = True
    End Sub

    Private Sub lstBIE_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles lstBIE.SelectedIndexChanged
        SetListSelectedItemsCount(lstBIE)
    End Sub

    ''' <summary>
    ''' The statistics help topic opens only when the first main tab and the statistics page of
    ''' tabDatabases are both selected. Anywhere else, help opens with context 0.
    ''' </summary>
    Private Sub btnHelp_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles btnHelp.Click
        If tabMain.SelectedTab Is _tabMain_TabPage0 AndAlso tabDatabases.SelectedTab Is TabPage2 Then
            Help.Show(cm_ndatabasetab_StatisticDB_HelpID)
        Else
            Help.Show(0)
        End If
    End Sub

    Private Sub mnuAbout_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuAbout.Click
        ' The About box is modal and owned by this form, and Using disposes it as soon as it
        ' closes.
        Using frmAbout As New Galtarix.AscentCapture.UserInterface.AboutBoxForm(0)
            frmAbout.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuExit_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuExit.Click
        ' Close raises the form's closing events just as closing the window does.
        Close()
    End Sub
End Class

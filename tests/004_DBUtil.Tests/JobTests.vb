Imports Res = DBUtil.My.Resources.Resources

''' <summary>
''' One test a job of the main window, each against a database that the program's install created.
''' </summary>
Public Class JobTests

    ''' <summary>
    ''' The main window as the start opens it: connection verified, user logged on, tabs filled.
    ''' </summary>
    Private Shared Function OpenMain(ByVal oAnswer As DialogAnswerer) As frmMain
        ' As My.MyApplication starts: the Security Boost settings, the capture directory, the
        ' connection, the logon, then the window.
        g_oACBoost = New Galtarix.ACSBST.CBst
        ' Init runs on the fresh shared g_oACBoost before the window exists, because the Security
        ' tab test later reads the boost settings back from this same global object.
        g_oACBoost.Init("<bst-init-key>")
        ' FindCaptureDirectory sets CaptureDirectory; the start-up test expects it to be the
        ' folder of ServerPath with a trailing separator.
        Assert.True(FindCaptureDirectory())
        Dim oMain As New frmMain
        ' VerifyConnection returns False when the connection works; the wrong-password test
        ' expects True, together with exactly one reported message.
        Assert.False(oMain.VerifyConnection())
        Assert.True(UserLogin())
        ' Show and one DoEvents pass let the load handlers fill the tabs before the caller reads
        ' any control.
        oMain.Show()
        Application.DoEvents()
        Return oMain
    End Function

    ''' <summary>
    ''' Every insert uses the fixed key 1, so a test calls either this or AddBatch, and only once
    ''' per freshly installed database; a second call would repeat the keys.
    ''' </summary>
    Private Shared Sub AddBatchClass()
        Execute("INSERT INTO BatchDef (BatchDefID, Name) VALUES (1, 'Invoices')")
        Execute("INSERT INTO DocumentDef (DocumentDefID, BatchDefID, Name) VALUES (1, 1, 'Invoice')")
        ' ConnectString 'old' is the marker that the edit-dialog handlers below check, so they
        ' rewrite the release setup only once.
        Execute("INSERT INTO ReleaseSetup (ReleaseSetupID, DocumentDefID, ConnectString, ReleaseDir, TextFileDir, PDFDir) VALUES (1, 1, 'old', '', '', '')")
    End Sub

    ''' <summary>
    ''' A batch class with one document class and its release setup, and one batch of it.
    ''' </summary>
    Friend Shared Sub AddBatch(ByVal nBatchID As Integer, ByVal strName As String, ByVal nState As Integer)
        ' The batch refers to BatchDefID 1 and the class name 'Invoices', which AddBatchClass has
        ' just inserted.
        AddBatchClass()
        ' nState is written as given: the tests use 2, which the Batch Info list shows as
        ' Res.Ready, and 4, which makes the support tab refuse a counter change with
        ' Res.DbConfigBatchesInProgress.
        Execute("INSERT INTO BatchCatalog (ExternalBatchID, BatchName, BatchDefID, ClassName, ProcessID, State) VALUES (" & nBatchID & ", '" & strName & "', 1, 'Invoices', 3, " & nState & ")")
    End Sub

    ''' <summary>
    ''' Answers the move dialogs: the statistics options (set by setOptions, then Yes) and the progress
    ''' window once its move has ended (its text goes to oProgress).
    ''' </summary>
    Private Shared Function AnswerMove(ByVal setOptions As Action(Of frmConfirmMoveStatisticalDatabase), ByVal oProgress As List(Of String)) As Action(Of Form)
        ' The handler is called for each form that is shown, so both checks test the form's type
        ' and do nothing for other forms.
        Return Sub(oForm As Form)
                   Dim oConfirm As frmConfirmMoveStatisticalDatabase = TryCast(oForm, frmConfirmMoveStatisticalDatabase)
                   ' Tag marks a confirm dialog as answered, so Yes is clicked once even if the
                   ' handler sees the same dialog again. setOptions is called without a null
                   ' check, so callers pass Nothing only when no statistics confirm dialog is
                   ' expected.
                   If oConfirm IsNot Nothing AndAlso oConfirm.Tag Is Nothing Then
                       oConfirm.Tag = "answered"
                       setOptions(oConfirm)
                       oConfirm.btYes.PerformClick()
                   End If
                   Dim oMove As frmDataArchitecture = TryCast(oForm, frmDataArchitecture)
                   ' The progress window counts as finished once its Cancel button has a
                   ' DialogResult other than None. Only then is the text recorded and the button
                   ' clicked, which closes the window; each finished move adds one entry, so tests
                   ' can assert a single entry.
                   If oMove IsNot Nothing AndAlso oMove.btnCancel.DialogResult <> DialogResult.None Then
                       oProgress.Add(oMove.txtMsg.Text)
                       oMove.btnCancel.PerformClick()
                   End If
               End Sub
    End Function

    ''' <summary>
    ''' Start-up on an installed database: the capture directory is found, the SQL Server option is
    ''' chosen and shows the installed database name, nothing is pending, and no message appears.
    ''' </summary>
    <Fact>
    Public Sub StartVerifiesTheConnectionLogsOnAndOpensTheTabs()
        Dim strDatabase As String = InstallDatabase()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            Assert.Equal(Path.GetDirectoryName(ServerPath) & Path.DirectorySeparatorChar, CaptureDirectory)
            ' The support tab shows only with /SupportTab.
            Assert.Equal(5, oMain.tabMain.TabPages.Count)
            Assert.True(oMain.optDBSqlServer.Checked)
            Assert.True(oMain.ctlSqlServer.Visible)
            Assert.Equal(strDatabase, oMain.ctlSqlServer.txtDBDatabaseName.Text)
            ' A disabled Apply button means the shown settings match the configuration.
            Assert.False(oMain.btnDBApply.Enabled)
            Assert.Empty(oAnswer.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' With the configuration reset, the window opens in install mode with the Batch Info page
    ''' disabled. Apply installs a new database, and the page and the SiteInfo row follow from that.
    ''' </summary>
    <Fact>
    Public Sub DatabaseTabInstallsANewDatabaseWhenNoneIsConfigured()
        ResetConfig()
        ' The name takes the first eight hex digits of a new GUID, so each run asks for a database
        ' that does not yet exist, such as "Fresh" followed by eight hex digits.
        Dim strDatabase As String = "Fresh" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            Assert.True(oMain.IsInstallingDatabase)
            Assert.False(oMain._tabMain_TabPage3.Enabled)
            Assert.True(oMain.btnDBApply.Enabled)
            oMain.optDBSqlServer.Checked = True
            FillSqlServer(oMain.ctlSqlServer, strDatabase, True)
            oMain.btnDBApply.PerformClick()
            Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
            ' The last message is the install report, filled with the move name, the server and
            ' the new database name, in that order.
            Assert.Equal(String.Format(Res.FreshCaptureInstall, Res.SqlServerMove, ServerName, strDatabase), oAnswer.Messages.Last())
            Assert.Equal(strDatabase, oConfig.DatabaseName)
            Assert.True(oMain._tabMain_TabPage3.Enabled)
            Assert.False(oMain.btnDBApply.Enabled)
            ' Exactly one SiteInfo row must exist after install, and the site name box is loaded
            ' from it.
            Assert.Equal(1, CInt(QueryValue("SELECT COUNT(*) FROM SiteInfo")))
            Assert.Equal(CStr(QueryValue("SELECT SiteName FROM SiteInfo")), oMain.txtSiteName.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The window is built directly, without OpenMain, so only the connection check runs, against a
    ''' stored password that cannot log on.
    ''' </summary>
    <Fact>
    Public Sub AWrongPasswordIsReportedAndEndsTheStart()
        InstallDatabase()
        GetIDorvolinConfig().SqlPassword = "wrong"
        Using oAnswer As New DialogAnswerer, oMain As New frmMain
            Assert.True(oMain.VerifyConnection())
            Assert.Single(oAnswer.Messages)
        End Using
    End Sub

    ''' <summary>
    ''' The database page first rejects an empty server name. Then a real move to another database
    ''' is confirmed, and the licence check stops it, leaving the configured database unchanged.
    ''' </summary>
    <Fact>
    Public Sub DatabaseTabValidatesAndRefusesAMoveWithoutTheEnterpriseLicence()
        Dim strDatabase As String = InstallDatabase()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            Dim oProgress As New List(Of String)
            ' Nothing is passed for setOptions because the database move shows no statistics
            ' confirm dialog.
            oAnswer.Handle = AnswerMove(Nothing, oProgress)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage0
            ' Switching the option swaps which connection control is visible.
            oMain.optDBOracle.Checked = True
            Assert.True(oMain.ctlOracle.Visible)
            Assert.False(oMain.ctlSqlServer.Visible)
            oMain.optDBSqlServer.Checked = True
            oMain.ctlSqlServer.cboDBServerName.Text = ""
            oMain.btnDBApply.PerformClick()
            ' Single proves the validation stops before any confirmation or move dialog.
            Assert.Equal(Res.DbEnterServer, oAnswer.Messages.Single())

            ' Appending "b" gives a name that differs from the installed database, so Apply treats
            ' it as a move and not as a no-op.
            FillSqlServer(oMain.ctlSqlServer, strDatabase & "b", True)
            oMain.btnDBApply.PerformClick()
            ' Confirmed, then the move dialog reports the licence server's refusal.
            Assert.Equal(Res.DbConfigConfirm, oAnswer.Messages(1))
            ' Messages keeps its order: index 0 is the server-name warning from the first Apply,
            ' index 1 the confirmation, and index 2 the licence refusal.
            Assert.Equal(Galtarix.IKdoLib.KdoLicence.Refusal().Message, oAnswer.Messages(2))
            ' The progress window still opens and ends once, and its text is recorded even though
            ' the move was refused.
            Assert.Single(oProgress)
            Assert.Equal(strDatabase, GetIDorvolinConfig().DatabaseName)
        End Using
    End Sub

    ''' <summary>
    ''' The move to the product's own instance is expected to succeed. Its progress text mentions
    ''' the BatchDef table, and afterwards the configuration names the standard instance and the
    ''' batch class is still readable.
    ''' </summary>
    <Fact>
    Public Sub DatabaseTabMovesTheDataToTheProductsOwnInstanceWithItsProgress()
        Dim strDatabase As String = InstallDatabase()
        AddStandardInstance()
        ' AddBatchClass gives the move a BatchDef row to copy, which the progress text and the
        ' final query both check.
        AddBatchClass()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            Dim oProgress As New List(Of String)
            oAnswer.Handle = AnswerMove(Nothing, oProgress)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage0
            oMain.optDBStandard.Checked = True
            oMain.btnDBApply.PerformClick()
            Assert.Contains("BatchDef", oProgress.Single())
            ' StartsWith is used because the success text is built from the resource after product
            ' tokens are replaced and the move name is inserted; only its start is compared.
            Assert.StartsWith(String.Format(Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(Res.DbConfigSuccess), Res.StandardMove), oAnswer.Messages.Last())
            Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
            Assert.True(oConfig.IsAscentCaptureInstance)
            Assert.Equal(StandardName, oConfig.DatabaseServer)
            Assert.Equal("Invoices", CStr(QueryValue("SELECT Name FROM BatchDef")))
        End Using
    End Sub

    ''' <summary>
    ''' Moving statistics to a separate database: the confirm dialog is answered with no data moved,
    ''' the licence refuses, and the configuration keeps statistics in the system database.
    ''' </summary>
    <Fact>
    Public Sub StatisticsTabConfirmsTheMoveAndTheLicenceRefusesASeparateDatabase()
        Dim strDatabase As String = InstallDatabase()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            Dim oProgress As New List(Of String)
            ' The handler selects the option that moves no statistics data before it clicks Yes.
            oAnswer.Handle = AnswerMove(Sub(oConfirm) oConfirm.optStatsMoveNone.Checked = True, oProgress)
            oMain.tabDatabases.SelectedTab = oMain.TabPage2
            Assert.True(oMain.optUseSystemDatabase.Checked)
            ' Apply stays disabled until the choice differs from the stored one, and becomes
            ' enabled once the separate database option is picked.
            Assert.False(oMain.btnStatsDbApply.Enabled)
            oMain.optUseSeparateDatabase.Checked = True
            Assert.True(oMain.btnStatsDbApply.Enabled)
            FillSqlServer(oMain.ctlStatsSqlServer, strDatabase & "s", True)
            oMain.btnStatsDbApply.PerformClick()
            Assert.Single(oProgress)
            ' The whole ordered list is compared: the save prompt first, then the licence refusal,
            ' with nothing in between.
            Assert.Equal({Res.SaveChangesPrompt, Galtarix.IKdoLib.KdoLicence.Refusal().Message}, oAnswer.Messages)
            Assert.False(GetIDorvolinConfig().StatsUseSeparateDB)
        End Using
    End Sub

    ''' <summary>
    ''' Moving statistics from a separate database back into the system database, with the option
    ''' set to delete the old statistics data.
    ''' </summary>
    <Fact>
    Public Sub StatisticsTabMovesTheStatisticsBackIntoTheSystemDatabase()
        ' The first installed database becomes the separate statistics database, and it receives
        ' the two StatsBatch rows.
        Dim strStats As String = InstallDatabase()
        Execute("INSERT INTO StatsBatch (ExternalBatchID, BatchName, BatchClassName, CreationDateTime) VALUES (11, 'Old', 'Invoices', '2024-01-02')")
        Execute("INSERT INTO StatsBatch (ExternalBatchID, BatchName, BatchClassName, CreationDateTime) VALUES (12, 'Older', 'Invoices', '2024-01-01')")
        ' A second install creates the system database that the configuration then uses; the next
        ' line points statistics back at the first one.
        InstallDatabase()
        CType(GetIDorvolinConfig(), Galtarix.ObroVia.DorvolinConfig).SetStatsDbmsSqlServer(ServerName, strStats, True, User, Password)
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            Dim oProgress As New List(Of String)
            ' Deleting the old data is chosen in the confirm dialog before Yes.
            oAnswer.Handle = AnswerMove(Sub(oConfirm) oConfirm.chkDeleteOldStatsData.Checked = True, oProgress)
            oMain.tabDatabases.SelectedTab = oMain.TabPage2
            Assert.True(oMain.optUseSeparateDatabase.Checked)
            Assert.False(oMain.btnStatsDbApply.Enabled)
            oMain.optUseSystemDatabase.Checked = True
            oMain.btnStatsDbApply.PerformClick()
            Assert.Equal(Res.SaveChangesPrompt, oAnswer.Messages.Single())
            Assert.Single(oProgress)
            Assert.False(GetIDorvolinConfig().StatsUseSeparateDB)
            ' The two rows inserted into the statistics database are expected to be counted after
            ' the move.
            Assert.Equal(2, CInt(QueryValue("SELECT COUNT(*) FROM StatsBatch")))
            Assert.False(oMain.btnStatsDbApply.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' The Security page rejects an empty login when Security Boost is on. It then writes the
    ''' account, the folder protection and the KGlobal flag, and finally switches the boost off
    ''' again.
    ''' </summary>
    <Fact>
    Public Sub SecurityTabWritesTheBoostSettingsAndKGlobal()
        InstallDatabase()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage1
            oMain.chkEnableSecurityBoost.CheckState = CheckState.Checked
            oMain.txtSBUserName.Text = ""
            oMain.btnSecurityApply.PerformClick()
            ' Single shows that nothing was written before the login check failed.
            Assert.Equal(Res.DbEnterLoginID, oAnswer.Messages.Single())

            oMain.txtSBUserName.Text = "svc"
            oMain.txtSBDomain.Text = "CORP"
            oMain.txtSBPassword.Text = "secret"
            oMain.chkProtectBatchImageFolder.Checked = True
            oMain.chkLinkedUserOnly.Checked = True
            oMain.btnSecurityApply.PerformClick()
            Assert.False(oMain.btnSecurityApply.Enabled)
            Assert.True(g_oACBoost.IsBoostEnabled())
            ' The stored user combines domain and name as domain backslash user, here "CORP\svc".
            Assert.Equal("CORP\svc", g_oACBoost.GBWUI)
            Assert.Equal("secret", g_oACBoost.GBWUP)
            Assert.True(g_oACBoost.IsProtectBatchImageFolderEnabled())
            ' The linked-users check box is stored in the database, not in the boost object.
            Assert.Equal(1, CInt(QueryValue("SELECT AllowEditingLinkedUsersOnly FROM KGlobal")))

            oMain.chkEnableSecurityBoost.CheckState = CheckState.Unchecked
            oMain.btnSecurityApply.PerformClick()
            Assert.False(g_oACBoost.IsBoostEnabled())
        End Using
    End Sub

    ''' <summary>
    ''' The browse dialog lists this machine first. Because no users can be read, the handler adds
    ''' one, and the chosen user replaces the name, takes the machine as domain and clears the
    ''' password.
    ''' </summary>
    <Fact>
    Public Sub SecurityBoostBrowseTakesTheUserPickedInTheDialog()
        InstallDatabase()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage1
            oMain.chkEnableSecurityBoost.CheckState = CheckState.Checked
            oMain.txtSBUserName.Text = "svc"
            oMain.txtSBPassword.Text = "secret"
            Dim oServers As String() = Nothing
            oAnswer.Handle = Sub(oForm As Form)
                                 Dim oBrowse As frmAnonUser = TryCast(oForm, frmAnonUser)
                                 ' oServers doubles as a guard, so the dialog is answered only the
                                 ' first time the handler sees it.
                                 If oBrowse IsNot Nothing AndAlso oServers Is Nothing Then
                                     oServers = oBrowse.cboServers.Items.Cast(Of String)().ToArray()
                                     ' Mono reads no users from the directory; the user picks one that the list would hold.
                                     oBrowse.lstUsers.Items.Add("anna")
                                     oBrowse.lstUsers.SelectedIndex = 0
                                     oBrowse.cmdOK.PerformClick()
                                 End If
                             End Sub
            oMain.btnSBBrowse.PerformClick()
            ' Distinct is used because the same error may be reported more than once; only the
            ' text itself must be unique.
            Assert.Equal(Res.ErrCantGetUsers, oAnswer.Messages.Distinct().Single())
            Assert.Equal(Environment.MachineName, oServers(0))
            Assert.Equal("anna", oMain.txtSBUserName.Text)
            Assert.Equal(Environment.MachineName, oMain.txtSBDomain.Text)
            ' A newly picked user clears the password that was typed for the previous one.
            Assert.Equal("", oMain.txtSBPassword.Text)
        End Using
    End Sub

    ''' <summary>
    ''' The site page rejects ID 0 and accepts 42, storing the ID and the name in SiteInfo. The
    ''' station ID rejects "ST/1" and accepts "SCAN77", which creates a marker file and updates the
    ''' stored setting.
    ''' </summary>
    <Fact>
    Public Sub SiteAndStationTabChangeTheSiteAndTheStation()
        InstallDatabase()
        ' The station marker file is expected in this folder beside ServerPath, so the folder must
        ' exist before the change.
        Dim strStationDir As String = Path.Combine(Path.GetDirectoryName(ServerPath), "StationId")
        Directory.CreateDirectory(strStationDir)
        ' The current station setting is saved first, because the test changes a machine-wide
        ' setting that outlives the test.
        Dim strOldStation As String = Galtarix.RENLETEC.Configuration.AscentInfo.GetRegistrySetting("StationID")
        Try
            Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
                oMain.tabMain.SelectedTab = oMain._tabMain_TabPage2
                oMain.txtSiteID.Text = "0"
                oMain.btnChangeSiteID.PerformClick()
                Assert.Equal(Res.InvalidSiteID, oAnswer.Messages.Last())

                oMain.txtSiteName.Text = "North"
                oMain.txtSiteID.Text = "42"
                oMain.btnChangeSiteID.PerformClick()
                Assert.Equal(Res.SiteIDChanged, oAnswer.Messages.Last())
                Assert.Equal(42, CInt(QueryValue("SELECT SiteID FROM SiteInfo")))
                Assert.Equal("North", CStr(QueryValue("SELECT SiteName FROM SiteInfo")))

                oMain.txtStationID.Text = "ST/1"
                oMain.btnChangeStationID.PerformClick()
                Assert.Equal(Res.InvalidStationID, oAnswer.Messages.Last())

                oMain.txtStationID.Text = "SCAN77"
                oMain.btnChangeStationID.PerformClick()
                Assert.Equal(Res.StationIdChanged, oAnswer.Messages.Last())
                Assert.True(File.Exists(Path.Combine(strStationDir, "SCAN77")))
                Assert.Equal("SCAN77", Galtarix.RENLETEC.Configuration.AscentInfo.GetRegistrySetting("StationID"))
            End Using
        Finally
            Galtarix.RENLETEC.Configuration.AscentInfo.SetRegistrySetting("StationID", strOldStation)
            ' Both settings are set back to the saved station value, whether or not the test
            ' passed.
            Galtarix.RENLETEC.Configuration.AscentInfo.SetRegistrySetting("SIDCheck", strOldStation)
        End Try
    End Sub

    ''' <summary>
    ''' The Batch Info page lists the batch as Ready. Editing saves the new connect string, and
    ''' editing after the batch is deleted reports the deletion and empties the list.
    ''' </summary>
    <Fact>
    Public Sub BatchInfoTabEditsTheReleaseSettingsOfADocumentClass()
        InstallDatabase()
        AddBatch(7, "Monday", 2)
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage3
            Assert.Equal("Monday", oMain.lstBIE.Items(0).Text)
            Assert.Equal(Res.Ready, oMain.lstBIE.Items(0).SubItems(3).Text)
            oAnswer.Handle = Sub(oForm As Form)
                                 Dim oEdit As frmBIEEdit = TryCast(oForm, frmBIEEdit)
                                 ' Checking for "old" makes the handler act only on the first
                                 ' showing of the edit dialog.
                                 If oEdit IsNot Nothing AndAlso oEdit.txtConnStr.Text = "old" Then
                                     oEdit.txtConnStr.Text = "DSN=Invoices"
                                     oEdit.btnOK.PerformClick()
                                 End If
                             End Sub
            oMain.btnEdit.PerformClick()
            Assert.Equal("DSN=Invoices", CStr(QueryValue("SELECT ConnectString FROM ReleaseSetup")))
            Assert.Empty(oAnswer.Messages)

            ' The catalog row is deleted behind the window's back, so the list still shows the
            ' batch when Edit is clicked.
            Execute("DELETE FROM BatchCatalog")
            oMain.btnEdit.PerformClick()
            Assert.Equal(Res.BIFBatchHasBeenDeleted, oAnswer.Messages.Single())
            Assert.Equal(0, oMain.lstBIE.Items.Count)
        End Using
    End Sub

    ''' <summary>
    ''' Switching the document class inside the edit dialog saves the first class after the prompt,
    ''' then loads the second class's own release settings.
    ''' </summary>
    <Fact>
    Public Sub BatchInfoEditSavesOnAnotherDocumentClassAndShowsThatClass()
        InstallDatabase()
        AddBatch(7, "Monday", 2)
        Execute("INSERT INTO DocumentDef (DocumentDefID, BatchDefID, Name) VALUES (2, 1, 'Receipt')")
        Execute("INSERT INTO ReleaseSetup (ReleaseSetupID, DocumentDefID, ConnectString, ReleaseDir, TextFileDir, PDFDir) VALUES (2, 2, 'receipts', '', '', '')")
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage3
            Dim strShown As String = Nothing
            oAnswer.Handle = Sub(oForm As Form)
                                 Dim oEdit As frmBIEEdit = TryCast(oForm, frmBIEEdit)
                                 If oEdit IsNot Nothing AndAlso oEdit.txtConnStr.Text = "old" Then
                                     oEdit.txtConnStr.Text = "DSN=Invoices"
                                     ' Picking the other class asks to save the changes (Yes), once this tick is over.
                                     oEdit.BeginInvoke(New Action(Sub()
                                                                      ' Index 1 is the second document class, Receipt,
                                                                      ' added above with ConnectString 'receipts'.
                                                                      oEdit.DCCombo.SelectedIndex = 1
                                                                      strShown = oEdit.DCCombo.Text & ": " & oEdit.txtConnStr.Text
                                                                      ' Cancel closes the dialog after the switch, so only
                                                                      ' the save made during the switch reaches the
                                                                      ' database.
                                                                      oEdit.btnCancel.PerformClick()
                                                                  End Sub))
                                 End If
                             End Sub
            oMain.btnEdit.PerformClick()
            Assert.Equal(Res.SaveChangesPrompt, oAnswer.Messages.Single())
            Assert.Equal("DSN=Invoices", CStr(QueryValue("SELECT ConnectString FROM ReleaseSetup WHERE ReleaseSetupID = 1")))
            ' The text shows that the dialog loaded Receipt's own settings and did not carry over
            ' the edited string.
            Assert.Equal("Receipt: receipts", strShown)
        End Using
    End Sub

    ''' <summary>
    ''' The Repair and Compact page lists the system database and the batch. The type options filter
    ''' the list, and compact and repair on both items finish without messages or a leftover status
    ''' window.
    ''' </summary>
    <Fact>
    Public Sub RepairAndCompactTabListsTheDatabasesByTypeAndWorksOnTheSelection()
        Dim strDatabase As String = InstallDatabase()
        AddBatch(3, "Tuesday", 2)
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage4
            ' The system database comes first, then the batch by its name.
            Assert.Equal(New String() {strDatabase, "Tuesday"}, oMain.lstDBInfo.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
            oMain.optTypeSystem.Checked = True
            ' Under the system filter one item remains, marked "S" in its type column.
            Assert.Equal("S", oMain.lstDBInfo.Items.Cast(Of ListViewItem).Single().SubItems(1).Text)
            oMain.optTypeBatch.Checked = True
            Assert.Equal("Tuesday", oMain.lstDBInfo.Items.Cast(Of ListViewItem).Single().Text)
            ' Going back to all items restores both, so Select All counts two.
            oMain.optTypeAll.Checked = True

            oMain.btnSelectAll.PerformClick()
            Assert.Equal("2", oMain.lblSelectedItems.Text)
            oMain.btnCompact.PerformClick()
            oMain.btnRepair.PerformClick()
            Assert.Empty(oAnswer.Messages)
            ' No status window may stay open, and the main window must be enabled again, after
            ' both operations.
            Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) TypeOf f Is frmStatus)
            Assert.True(oMain.Enabled)
        End Using
    End Sub

    ''' <summary>
    ''' The support page checks for a valid integer, writes the three counters to KGlobal, and
    ''' refuses to change the sequence number while a batch is in progress.
    ''' </summary>
    <Fact>
    Public Sub SupportTabChangesTheCounters()
        InstallDatabase()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            ' As with /SupportTab.
            oMain.tabMain.TabPages.Add(oMain._tabMain_TabPage5)
            oMain.tabMain.SelectedTab = oMain._tabMain_TabPage5
            oMain.txtSupSequenceNumber.Text = "abc"
            oMain.btnSupSequenceNumberChange.PerformClick()
            Assert.Equal(Res.InvalidInteger, oAnswer.Messages.Last())
            oMain.txtSupSequenceNumber.Text = "500"
            oMain.btnSupSequenceNumberChange.PerformClick()
            oMain.txtSupUniqueBatchID.Text = "900"
            oMain.btnSupBatchIDChange.PerformClick()
            oMain.txtSupUniqueDocID.Text = "1234"
            oMain.btnSupDocIDChange.PerformClick()
            Assert.Equal(500, CInt(QueryValue("SELECT NextSequenceNumber FROM KGlobal")))
            Assert.Equal(900, CInt(QueryValue("SELECT NextExternalBatchID FROM KGlobal")))
            Assert.Equal(1234, CInt(QueryValue("SELECT UniqueDocID FROM KGlobal")))

            ' State 4 marks the batch as in progress, so the next change is refused and the
            ' counter stays at 500.
            AddBatch(1, "Busy", 4)
            oMain.txtSupSequenceNumber.Text = "600"
            oMain.btnSupSequenceNumberChange.PerformClick()
            Assert.Equal(Res.DbConfigBatchesInProgress, oAnswer.Messages.Last())
            Assert.Equal(500, CInt(QueryValue("SELECT NextSequenceNumber FROM KGlobal")))
        End Using
    End Sub

    ''' <summary>
    ''' About shows an About box, which the handler records and closes. Help opens no form and shows
    ''' no message, and Exit hides the main window.
    ''' </summary>
    <Fact>
    Public Sub AboutAndExitFromTheMenu()
        InstallDatabase()
        Using oAnswer As New DialogAnswerer, oMain As frmMain = OpenMain(oAnswer)
            Dim strAbout As String = Nothing
            oAnswer.Handle = Sub(oForm As Form)
                                 ' The About box is matched by type, and its caption is kept to
                                 ' prove it was shown.
                                 If TypeOf oForm Is Galtarix.AscentCapture.UserInterface.AboutBoxForm Then
                                     strAbout = oForm.Text
                                     oForm.Close()
                                 End If
                             End Sub
            oMain.mnuAbout.PerformClick()
            Assert.NotNull(strAbout)
            ' No help file stands beside the program here, so Help opens nothing and reports nothing.
            Dim nForms As Integer = Application.OpenForms.Count
            oMain.btnHelp.PerformClick()
            ' One DoEvents pass gives any window that Help might open a chance to appear before
            ' the forms are counted.
            Application.DoEvents()
            Assert.Equal(nForms, Application.OpenForms.Count)
            Assert.Empty(oAnswer.Messages)
            oMain.mnuExit.PerformClick()
            Assert.False(oMain.Visible)
        End Using
    End Sub

End Class

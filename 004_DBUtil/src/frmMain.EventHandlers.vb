' Handles the main form's database maintenance and settings events. It compacts or repairs the
' databases selected in a list, applies database configuration moves, and changes the next batch
' ID, document ID and sequence number. It also applies the settings on the security tab. Most
' handlers validate input, call Utilities, a COM session or a database wrapper, and report through
' ShowMsgBox, catching COMException so a failed call becomes a message. The security tab shares
' three pending flags (m_bNeedSBApply, m_bNeedUSCGBCompiantApply, m_bNeedLinkedUserOnlyApply) that
' btnSecurityApply_Click checks and clears. VerifyDatabaseTabChanges throws
' OperationCanceledException when the user declines its confirmation.
#Region " Imports "

Imports ACLicClnt
Imports Galtarix.Capture.SDK.Admin
Imports Galtarix.Capture.SDK.Exceptions
Imports Galtarix.RENLETEC.Error.DorvolinResourceManager
Imports System.Environment
Imports System.ComponentModel
Imports System.Runtime.InteropServices
#End Region

Partial Friend Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Form Code "

#Region "Database Functions"

    ''' <summary>
    ''' Compacts or repairs every selected item in lstDBInfo, in list order. A status window shows
    ''' progress while this form is disabled, so no other command can start mid-run. Items whose
    ''' column 1 text is "S" (except PubTypeTemplate) go to the BC database routines; the others go
    ''' to CompactDB with the path in column 2. Only COMException is caught, and the Finally block
    ''' closes the status window and re-enables the form.
    ''' </summary>
    Private Sub DoTheWork(ByRef eType As Constants_Renamed.DatabaseRepairTypes)
        Dim oItem As ListViewItem

        Try

            Dim nSelectedCount, nProcessedCount, nBatchID As Integer
            ' Counted once up front so the progress fraction below has a fixed denominator.
            nSelectedCount = lstDBInfo.SelectedItems.Count
            If nSelectedCount < 1 Then
                MsgBox(My.Resources.Resources.SelectDatabase, MsgBoxStyle.Exclamation, My.Resources.Resources.SelectDB)
            End If
            nProcessedCount = 0
            ' Shown before the form is disabled so progress stays visible. The title is set only
            ' for Compact or Repair; any other type leaves it unchanged.
            frmStatus.Show()
            If eType = Constants_Renamed.DatabaseRepairTypes.Compact Then
                frmStatus.Text = My.Resources.Resources.Compact
            ElseIf eType = Constants_Renamed.DatabaseRepairTypes.Repair Then
                frmStatus.Text = My.Resources.Resources.Repair
            End If
            Enabled = False
            For Each oItem In lstDBInfo.Items
                If oItem.Selected Then
                    frmStatus.StatusMessage = My.Resources.Resources.Processing & oItem.Text & vbCrLf & oItem.SubItems.Item(2).Text
                    nProcessedCount = nProcessedCount + 1
                    ' Fraction done after this item. For example, the 2nd of 4 selected items
                    ' gives 2 / 4 = 0.5.
                    frmStatus.Percent = CSng(nProcessedCount) / CSng(nSelectedCount)
                    ' Lets the status window repaint before the blocking database call. Without
                    ' it, the message and percent would not show until the loop ended.
                    Application.DoEvents()
                    ' And does not short-circuit, so both comparisons are always evaluated.
                    If oItem.SubItems.Item(1).Text = "S" And oItem.Text <> "PubTypeTemplate" Then
                        If eType = Constants_Renamed.DatabaseRepairTypes.Compact Then
                            Utilities.CompactBCDB()
                        ElseIf eType = Constants_Renamed.DatabaseRepairTypes.Repair Then
                            Utilities.RepairBCDB()
                        End If
                    Else
                        ' An item with no Tag is compacted with batch ID 0. Otherwise the Tag must
                        ' convert to Integer; a failed CType is not caught here, but the Finally
                        ' still runs.
                        If oItem.Tag Is Nothing Then
                            nBatchID = 0
                        Else
                            nBatchID = CType(oItem.Tag, Integer)
                        End If
                        Utilities.CompactDB(oItem.SubItems.Item(2).Text, nBatchID)
                    End If
                    ' Records each processed item's path (column 2) through AbsLogin after the
                    ' operation returns.
                    AbsLogin.LogError(0, _
                                      "frmMain.DoTheWork", 0, 0, 0, 0, 0, oItem.SubItems.Item(2).Text, "", _
                                      """")
                    frmStatus.StatusMessage = ""
                    Application.DoEvents()
                End If
            Next
        Catch ex As COMException
            Dim oMethod As System.Reflection.MethodBase = System.Reflection.MethodBase.GetCurrentMethod()
            ' A COM error ends the whole loop, so items after the failing one are not processed.
            ' Only the low 16 bits of the HRESULT are logged, e.g. &H80040005 And &HFFFF = 5.
            Utilities.LogError(ex.ErrorCode And &HFFFF, oMethod.DeclaringType.Name & "." & oMethod.Name, 0, ex.Message, True)
        Finally
            ' Runs on both success and failure so the form is never left disabled.
            frmStatus.Close()
            Enabled = True
        End Try
    End Sub

#End Region


#Region " Event Functions "

    '-- Wizard Events
#Region " Wizard Buttons "

#Region " Repair Database Wizard "

    ''' <summary>
    ''' Validates the database inputs, asks for confirmation, applies the configuration through
    ''' ApplyDbChanges and reports the result. Each expected exception type is caught separately.
    ''' Invalid-input and move exceptions end the handler silently. Authentication, instance and COM
    ''' errors are logged with this method's name. A cancellation is shown in a message box.
    ''' </summary>
    Private Sub btnDBApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDBApply.Click
        Dim sMoveType As String = String.Empty
        Dim oIDorvolinConfig As Galtarix.IObroVia.IDorvolinConfig
        Dim strInstallOrApplySuccess As String
        Dim strOldDBServer As String
        Dim strOldDBName As String

        Try
            ' Throws DbInputsInvalidException on bad input, which skips the confirmation and
            ' everything after it.
            ValidateDBInputs()

            If (MsgBoxResult.Yes = ShowMsgBox(My.Resources.Resources.DbConfigConfirm, _
                MsgBoxStyle.YesNo Or MsgBoxStyle.Question)) Then

                ' The move label comes from the first checked option. If none of the first three
                ' is checked, the last option's label is used.
                If optDBStandard.Checked Then
                    sMoveType = My.Resources.Resources.StandardMove
                ElseIf optDBSqlServer.Checked Then
                    sMoveType = My.Resources.Resources.SqlServerMove
                ElseIf optDBIbmDb2.Checked Then
                    sMoveType = My.Resources.Resources.IbmDb2Move
                Else
                    sMoveType = My.Resources.Resources.OracleMove
                End If

                ' The old server and database name are captured before the apply. After
                ' ApplyDbChanges, the same object's properties are read again for comparison.
                oIDorvolinConfig = GetIDorvolinConfig()
                strOldDBServer = oIDorvolinConfig.DatabaseServer
                strOldDBName = oIDorvolinConfig.DatabaseName

                ' A False result skips every message, log entry and tab update below.
                If ApplyDbChanges() Then

                    ' A fresh install reports the new location. The message for the last option
                    ' takes no database name.
                    If IsInstallingDatabase Then
                        If optDBOracle.Checked Then
                            strInstallOrApplySuccess = String.Format(My.Resources.Resources.FreshOracleInstall, sMoveType, oIDorvolinConfig.DatabaseServer)
                        Else
                            strInstallOrApplySuccess = String.Format(My.Resources.Resources.FreshCaptureInstall, sMoveType, oIDorvolinConfig.DatabaseServer, oIDorvolinConfig.DatabaseName)
                        End If
                    Else
                        ' Tokens are replaced in the template first; String.Format then puts the
                        ' move label into {0}.
                        strInstallOrApplySuccess = String.Format(ReplaceProductTokens(My.Resources.Resources.DbConfigSuccess), sMoveType)

                        Dim strDbServerName As String = oIDorvolinConfig.DatabaseServer
                        Dim strDbName As String = oIDorvolinConfig.DatabaseName

                        ' Or evaluates both comparisons. A move note is appended when the server
                        ' or the database name differs, ignoring case, so "SRV1" to "srv1" adds
                        ' nothing.
                        If (StrComp(strDbServerName, strOldDBServer, CompareMethod.Text) <> 0) Or (StrComp(strDbName, strOldDBName, CompareMethod.Text) <> 0) Then
                            Dim strMessage As String
                            ' An empty new database name picks the message variant that has no
                            ' name placeholder.
                            If strDbName = "" Then
                                strMessage = String.Format(My.Resources.Resources.DbConfigDBHasMovedNoDatabaseName, strOldDBServer, strDbServerName)
                            Else
                                strMessage = String.Format(My.Resources.Resources.DbConfigDBHasMoved, strOldDBServer, strDbServerName, strDbName)
                            End If
                            strInstallOrApplySuccess = strInstallOrApplySuccess & vbNewLine & strMessage
                        End If
                    End If


                    ShowMsgBox(strInstallOrApplySuccess, MsgBoxStyle.Information)
                    ' The success text is also written to the log with error number 0.
                    LogError(0, "", 0, strInstallOrApplySuccess, False)

                    ' Touched only when that page is in the tab control. The page at index 4 is
                    ' enabled just for the first two options.
                    If tabMain.TabPages.Contains(_tabMain_TabPage4) Then
                        tabMain.TabPages(4).Enabled = optDBStandard.Checked Or optDBSqlServer.Checked
                    End If

                End If
            End If

            'Need to show the AdminUser tab if KCM changes from Ascent Capture to Ascent File Components
            oIDorvolinConfig = GetIDorvolinConfig()
            ' Runs whether or not the user confirmed, as long as nothing above threw.
            frmStartMgrAndKPSGPasswords.Enabled = oIDorvolinConfig.IsAscentCaptureInstance
        Catch ex As DbInputsInvalidException
            '-- Input already logged and validation message shown, just do nothing
        Catch ex As DatabaseMoveException
        Catch ex As DbConfigInvalidAuthenticationException
            '-- Invalid management authentication specified
            Dim oMethod As System.Reflection.MethodBase = System.Reflection.MethodBase.GetCurrentMethod()
            ' The Err number and Erl value come from the Visual Basic error object; the source is
            ' built from reflection as Type.Method.
            LogError(Err().Number, oMethod.DeclaringType.Name & "." & oMethod.Name, Erl(), ex.Message, True)
        Catch ex As DbConfigInvalidSqlServerInstanceException
            '-- Invalid instance name specified
            Dim oMethod As System.Reflection.MethodBase = System.Reflection.MethodBase.GetCurrentMethod()
            LogError(Err().Number, oMethod.DeclaringType.Name & "." & oMethod.Name, Erl(), ex.Message, True)
        Catch ex As COMException
            '-- Unhandled error, log it
            Dim oMethod As System.Reflection.MethodBase = System.Reflection.MethodBase.GetCurrentMethod()
            LogError(Err().Number, oMethod.DeclaringType.Name & "." & oMethod.Name, Erl(), ex.Message, True)
        Catch ex As OperationCanceledException
            ' Shown as a warning under the form's caption.
            MessageBox.Show(ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Runs Repair over the selected items, then returns focus to the list.
    ''' </summary>
    Private Sub btnRepair_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRepair.Click
        DoTheWork(Constants_Renamed.DatabaseRepairTypes.Repair)
        lstDBInfo.Focus()
    End Sub
#End Region


    ''' <summary>
    ''' Selects every row, then refreshes the selected-count display and button states to match the
    ''' new selection.
    ''' </summary>
    Private Sub btnSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSelectAll.Click
        Dim oItem As ListViewItem

        For Each oItem In lstDBInfo.Items
            oItem.Selected = True
        Next
        SetListSelectedItemsCount(lstDBInfo)
        lstDBInfo.Focus()
        SetButtons()
    End Sub

    ''' <summary>
    ''' Changes the next external batch ID only when the batch count is zero. Using disposes the
    ''' client on every exit path, including the early Exit Sub.
    ''' </summary>
    Private Sub btnSupBatchIDChange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSupBatchIDChange.Click

        Try
            Using oBatchCat As New BatchCatDbClientRtc(True)

                If oBatchCat.GetBatchCount() > 0 Then
                    ShowMsgBox(My.Resources.Resources.DbConfigBatchesInProgress, MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                ' IsNumeric accepts text such as "1.5" or "3000000000". CInt rounds "1.5" to 2 and
                ' throws OverflowException for "3000000000", which the Catch below reports.
                If IsNumeric(txtSupUniqueBatchID.Text) = True Then
                    oBatchCat.UpdateNextExternalBatchID(CInt(txtSupUniqueBatchID.Text))
                    ShowMsgBox(My.Resources.Resources.NextExternalBatchIDChanged, MsgBoxStyle.Information)
                Else
                    ShowMsgBox(My.Resources.Resources.InvalidInteger, MsgBoxStyle.Exclamation)
                    txtSupUniqueBatchID.Focus()
                End If

            End Using
        Catch ex As COMException
            ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Catch ex As OverflowException
            ShowMsgBox(My.Resources.Resources.ErrorMessage & ": " & My.Resources.Resources.Overflow, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Changes the unique document ID through an ops session, only when no batches exist. The
    ''' session is opened only if the new value differs from the current one. An equal value still
    ''' shows the success message.
    ''' </summary>
    Private Sub btnSupDocIDChange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSupDocIDChange.Click
        Dim oOpsSess As Galtarix.AbsDB.AbsOpsSession

        Try
            If GetBatchesCount() > 0 Then
                ShowMsgBox(My.Resources.Resources.DbConfigBatchesInProgress, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            If IsNumeric(txtSupUniqueDocID.Text) = True Then
                Dim uniqueDocID As Integer
                Dim nID As Integer
                nID = CInt(txtSupUniqueDocID.Text)

                uniqueDocID = GetUniqueDocID()

                If nID <> uniqueDocID Then
                    ' The Finally closes the catalog and releases the session even if the
                    ' assignment throws.
                    oOpsSess = AbsLogin.OpenOpsSession(0)
                    Try
                        oOpsSess.UniqueDocID = nID
                    Finally
                        oOpsSess.CloseBatchCatDb()
                        ' Checked first because Marshal.ReleaseComObject throws ArgumentException
                        ' for a non-COM object.
                        If Marshal.IsComObject(oOpsSess) Then Marshal.ReleaseComObject(oOpsSess)
                    End Try
                End If
                ShowMsgBox(My.Resources.Resources.UniqueDocIDChanged, MsgBoxStyle.Information)
            Else
                ShowMsgBox(My.Resources.Resources.InvalidInteger, MsgBoxStyle.Exclamation)
                txtSupUniqueDocID.Focus()
            End If
        Catch ex As COMException
            ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Catch ex As OverflowException
            ShowMsgBox(My.Resources.Resources.ErrorMessage & ": " & My.Resources.Resources.Overflow, MsgBoxStyle.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the next sequence number after the same zero-batch check. Values outside 0 to
    ''' 2,000,000,000 get a range message: -1 is refused, while 2000000000 is accepted.
    ''' </summary>
    Private Sub btnSupSequenceNumberChange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSupSequenceNumberChange.Click

        Dim lSequenceNumber As Integer

        Try
            Using oBatchCat As New BatchCatDbClientRtc(True)

                If oBatchCat.GetBatchCount() > 0 Then
                    ShowMsgBox(My.Resources.Resources.DbConfigBatchesInProgress, MsgBoxStyle.Exclamation)
                    Exit Sub
                End If

                If IsNumeric(txtSupSequenceNumber.Text) Then
                    lSequenceNumber = CInt(txtSupSequenceNumber.Text)
                    ' Or evaluates both sides. CInt has already thrown for anything above
                    ' 2,147,483,647, so the upper test only catches 2,000,000,001 to
                    ' 2,147,483,647.
                    If ((lSequenceNumber < 0) Or _
                        (lSequenceNumber > 2000000000)) Then
                        ShowMsgBox(My.Resources.Resources.ValueOutOfRange & " " & My.Resources.Resources.EnterValidValue, MsgBoxStyle.Exclamation)
                    Else
                        oBatchCat.UpdateNextSequenceNumber(lSequenceNumber)
                        ShowMsgBox(My.Resources.Resources.NextSequenceNumberChanged, MsgBoxStyle.Information)
                    End If
                Else
                    ShowMsgBox(My.Resources.Resources.InvalidInteger, MsgBoxStyle.Exclamation)
                    txtSupSequenceNumber.Focus()
                End If

            End Using
        Catch ex As COMException
            ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Catch ex As OverflowException
            ShowMsgBox(My.Resources.Resources.ErrorMessage & ": " & My.Resources.Resources.Overflow, MsgBoxStyle.Exclamation)
        End Try
    End Sub
#End Region


#Region " Event Functions "

    ''' <summary>
    ''' Clears the selection, then refreshes the selected-count display and button states.
    ''' </summary>
    Private Sub btnUnSelectAll_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnUnSelectAll.Click
        Dim oItem As ListViewItem

        For Each oItem In lstDBInfo.SelectedItems
            oItem.Selected = False
        Next
        SetListSelectedItemsCount(lstDBInfo)
        lstDBInfo.Focus()
        SetButtons()
    End Sub

    ''' <summary>
    ''' Any change to the check box re-enables or disables the account fields, turns on Apply and
    ''' marks the account settings as pending.
    ''' </summary>
    Private Sub chkEnableSecurityBoost_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkEnableSecurityBoost.CheckStateChanged

        ' Init the UI based on what was clicked.
        InitSBUI()

        ' Now signal that we have to apply the changes.
        btnSecurityApply.Enabled = True
        m_bNeedSBApply = True
    End Sub

    ''' <summary>
    ''' Applies up to three independent pending changes in order, each guarded by its own flag so
    ''' only flagged settings are written. The account part clears m_bNeedSBApply only after
    ''' validation and ApplySBData succeed, so a caught error leaves it pending. The other two parts
    ''' still run after such an error.
    ''' </summary>
    Private Sub btnSecurityApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSecurityApply.Click

        If m_bNeedSBApply Then

            Try
                ValidateSBInputs()

                Dim sUserName As String = Trim(txtSBDomain.Text) & "\" & Trim(txtSBUserName.Text)

                ' The parentheses make the password an expression, so the ByRef parameter gets a
                ' temporary value and nothing is written back to the text box.
                ApplySBData(chkEnableSecurityBoost.Checked, sUserName, (txtSBPassword.Text), chkProtectBatchImageFolder.Checked)

                m_bNeedSBApply = False
            Catch ex As SecurityBoostException
                ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Catch ex As SecurityBoostInputException
                ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation)
            Catch ex As COMException
                ShowMsgBox(My.Resources.Resources.SBLowLevelErrPrefix & NewLine & ex.Message, MsgBoxStyle.Exclamation)
            End Try
        End If


        If m_bNeedUSCGBCompiantApply Then


            ' The check box state is passed straight to InitCreateUsersRolesForUpgrade. The
            ' wrapper is disposed when the Using block ends.
            Using kdoDB As KdoDatabaseRtc = New KdoDatabaseRtc()

                If (chkbUSGCBCompliant.Checked = True) Then
                    kdoDB.InitCreateUsersRolesForUpgrade(True)
                Else
                    kdoDB.InitCreateUsersRolesForUpgrade(False)
                End If
            End Using


            btnSecurityApply.Enabled = False
            m_bNeedUSCGBCompiantApply = False
        End If

        If m_bNeedLinkedUserOnlyApply Then

            Using kdoDB As KdoDatabaseRtc = New KdoDatabaseRtc()

                ' Opened explicitly before Execute, unlike the block above, which only calls the
                ' init method.
                kdoDB.Open()
                Dim sParamLinkedUserOnly As String

                ' Only the literal "1" or "0" is ever joined into the SQL text.
                If (chkLinkedUserOnly.Checked = True) Then
                    sParamLinkedUserOnly = "1"
                Else
                    sParamLinkedUserOnly = "0"
                End If

                ' Has no WHERE clause, so it sets the column on every row of KGlobal.
                kdoDB.Execute("UPDATE KGlobal SET AllowEditingLinkedUsersOnly=" & sParamLinkedUserOnly, False)

            End Using

            btnSecurityApply.Enabled = False
            m_bNeedLinkedUserOnlyApply = False
        End If


    End Sub

    ''' <summary>
    ''' Prefills the user picker with the typed user name and domain. If no domain was typed, the
    ''' user's domain is used, unless it equals the machine name. A non-empty pick replaces both
    ''' boxes.
    ''' </summary>
    Private Sub btnSBBrowse_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSBBrowse.Click

        ' First init the form with the user name and domain.
        frmAnonUser.UserName = txtSBUserName.Text
        If Not String.IsNullOrEmpty(txtSBDomain.Text) Then
            ' if a domain was specified then use it.
            frmAnonUser.DomainName = txtSBDomain.Text
        Else
            ' Otherwise if this is not a workgroup setup then use the domain name that the machine is in.
            If UserDomainName <> MachineName Then
                frmAnonUser.DomainName = UserDomainName
            End If
        End If

        ' Next show the dialog box to get a user selection.
        If frmAnonUser.ShowDialog() = DialogResult.OK Then
            ' OK was selected so validate the response.
            If String.IsNullOrEmpty(frmAnonUser.UserName) = False Then
                ' User name and domain.
                ' Init the respective text fields.
                txtSBUserName.Text = frmAnonUser.UserName
                txtSBDomain.Text = frmAnonUser.DomainName

                ' Always set the security account password to blank after using
                ' a password from a non-standard mechanism (i.e. the browse button).
                txtSBPassword.Clear()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Loads the current settings from g_oACBoost into the security tab, then clears the pending
    ''' flag and disables Apply so that loading does not count as a user change.
    ''' </summary>
    Private Sub InitSBInfo()
        ' Are we currently boosting?

        ' First enable the check boxes.
        Dim bEnableBoost As Boolean = g_oACBoost.IsBoostEnabled()

        chkEnableSecurityBoost.Checked = bEnableBoost

        If bEnableBoost = True Then
            txtSBPassword.Text = g_oACBoost.GBWUP
        Else
            txtSBPassword.Clear()
        End If
        ' need to set the user name and password. But must get domain if it exists and split that
        ' of separately from the user name.
        Dim sVal As String = g_oACBoost.GBWUI
        ' InStr is 1-based and returns 0 when there is no backslash, so a plain name fills only
        ' the user box.
        Dim nIndex As Integer = InStr(1, sVal, "\")
        If nIndex <> 0 Then
            ' For "CORP\svc", nIndex is 5. Left takes 4 characters ("CORP") and Right takes 8 - 5
            ' = 3 characters ("svc").
            txtSBDomain.Text = Strings.Left(sVal, nIndex - 1)
            txtSBUserName.Text = Strings.Right(sVal, Len(sVal) - nIndex)
        Else
            ' set user name
            txtSBUserName.Text = sVal
            ' no domain exists
            txtSBDomain.Clear()
        End If

        Dim isProtectBatchImageFolder As Boolean = g_oACBoost.IsProtectBatchImageFolderEnabled()

        If isProtectBatchImageFolder = True Then
            chkProtectBatchImageFolder.Checked = True
        Else
            chkProtectBatchImageFolder.Checked = False
        End If

        ' Setting chkEnableSecurityBoost.Checked above fires its CheckStateChanged handler when
        ' the state changes, which sets this flag and enables Apply. These two lines undo that.
        m_bNeedSBApply = False
        btnSecurityApply.Enabled = False

    End Sub

    ''' <summary>
    ''' Enables or disables the account fields, their labels, the browse button and the image folder
    ''' option together, following the check box.
    ''' </summary>
    Private Sub InitSBUI()
        ' enable/disable the RENLETEC fields based on whether boost is enabled.
        Dim bInit As Boolean = chkEnableSecurityBoost.Checked

        txtSBUserName.Enabled = bInit
        txtSBPassword.Enabled = bInit
        txtSBDomain.Enabled = bInit
        btnSBBrowse.Enabled = bInit
        lblSBUserID.Enabled = bInit
        lblSBPassword.Enabled = bInit
        lblSBDomain.Enabled = bInit
        chkProtectBatchImageFolder.Enabled = bInit

    End Sub

    ''' <summary>
    ''' Returns the user's Yes or No answer to the save-changes prompt.
    ''' </summary>
    Private Function FireVerifyChangeDlg() As MsgBoxResult
        Return ShowMsgBox(My.Resources.Resources.SaveChangesPrompt, MsgBoxStyle.Question Or MsgBoxStyle.YesNo)

    End Function

    ''' <summary>
    ''' Offers to save pending changes on the selected database sub-tab: index 0 is the main
    ''' database, any other index the statistics database. Yes leads to a second confirmation and
    ''' then the apply. Declining that second step throws OperationCanceledException so the caller
    ''' can stop. No at the first prompt only disables that tab's Apply button.
    ''' </summary>
    Private Sub VerifyDatabaseTabChanges()
        Dim eAnswer As MsgBoxResult
        '-- For database tab

        If (tabDatabases.SelectedIndex = 0) Then
            '-- Get global DB info changes
            If btnDBApply.Enabled Then
                eAnswer = FireVerifyChangeDlg()
                If eAnswer = MsgBoxResult.Yes Then
                    eAnswer = ShowMsgBox(My.Resources.Resources.DbConfigConfirm, MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
                    If eAnswer = MsgBoxResult.Yes Then
                        ApplyDbChanges()
                    Else
                        Throw New OperationCanceledException
                    End If
                Else
                    btnDBApply.Enabled = False
                End If
            End If
        Else
            '-- statistics db
            If btnStatsDbApply.Enabled Then
                eAnswer = FireVerifyChangeDlg()
                If eAnswer = MsgBoxResult.Yes Then
                    ' The dialog supplies the move option and the delete-old-data choice. Both are
                    ' stored in fields before ApplyStatsDbChanges is called.
                    Dim frmCMSD As New frmConfirmMoveStatisticalDatabase()

                    If frmCMSD.ShowDialog() = DialogResult.Yes Then
                        m_eStatsMoveOption = frmCMSD.StatsMoveOptions
                        m_bDeleteOldStatsData = frmCMSD.DeleteOldStatsData

                        ApplyStatsDbChanges()

                        ' Recomputes the statistics Apply button after the apply.
                        UpdateBtnStatsDBApply()
                    Else
                        Throw New OperationCanceledException
                    End If
                Else
                    btnStatsDbApply.Enabled = False
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Prompts to save a pending account change. Yes validates and applies; a validation exception
    ''' propagates to the caller. No only disables the Apply button.
    ''' </summary>
    Private Sub VerifySBChanges()

        If m_bNeedSBApply Then
            Dim eAnswer As MsgBoxResult = FireVerifyChangeDlg()
            If eAnswer = MsgBoxResult.Yes Then
                Dim sUserName As String = Trim(txtSBDomain.Text) & "\" & Trim(txtSBUserName.Text)

                Dim bEnable As Boolean = chkEnableSecurityBoost.Checked

                ValidateSBInputs()

                ApplySBData(bEnable, sUserName, txtSBPassword.Text, chkProtectBatchImageFolder.Checked)

            Else
                btnSecurityApply.Enabled = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the settings through Utilities.UpdateSecurityBoostConfig, then shows an enabled or
    ''' disabled message with product tokens replaced. If the update throws, the message is skipped
    ''' and Apply stays enabled.
    ''' </summary>
    Private Sub ApplySBData(ByRef bEnable As Boolean, ByRef strUserName As String, ByRef strPwd As String, ByRef bProtectBatchImageFolder As Boolean)
        ' let the call sort out what it means for RENLETEC.
        Utilities.UpdateSecurityBoostConfig(bEnable, strUserName, strPwd, bProtectBatchImageFolder)

        ' tell them what happened.
        Dim sMsg As String

        If bEnable = True Then
            ' tell them that Security Boost was enabled
            sMsg = ReplaceProductTokens(My.Resources.Resources.SBEnabled)
        Else
            ' tell them that Security Boost was disabled
            sMsg = ReplaceProductTokens(My.Resources.Resources.SBDisabled)
        End If

        ShowMsgBox(sMsg, MsgBoxStyle.Information)

        btnSecurityApply.Enabled = False

    End Sub

#End Region


#Region " Form Functions "

#Region " Initialization Functions "

    ''' <summary>
    ''' Closes the splash screen, reads site info unless installing, and fills the station ID and
    ''' tabs. The linked-user option and GroupBox2 are enabled only when the database is installed,
    ''' the site is not remote and UserProfileID is 1. If InitProfileCapture fails, the error is
    ''' logged and the method returns early, skipping UpdateBtnStatsDBApply.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim oDorvolinConfig As Galtarix.IObroVia.IDorvolinConfig
        ' The base call runs first so Load event handlers fire before the setup below.
        MyBase.OnLoad(e)
        ' The main window takes the splash screen's place.
        My.Application.CloseSplashScreen()

        ' Don't set the BCDB name when we are installing the database because we are
        ' going to have to set the company first
        If Not IsInstallingDatabase Then
            GetSiteInfo()
        End If

        txtStationID.Text = GetStationID()
        InitializeTabs()


        oDorvolinConfig = GetIDorvolinConfig()
        If oDorvolinConfig.IsDatabaseInstalled Then
            If Not IsRemoteSite() Then
                Using oProfileCapture As New Galtarix.PFCapture.ProfileCapture()
                    Try
                        oProfileCapture.InitProfileCapture()
                    Catch ex As Exception
                        Dim oMethod As System.Reflection.MethodBase = System.Reflection.MethodBase.GetCurrentMethod()
                        Dim sSource As String = oMethod.DeclaringType.Name & "." & oMethod.Name
                        ' A Visual Basic Catch fills Err from the caught exception, so its number
                        ' and description go into the message.
                        Dim sMessage As String = String.Format(My.Resources.Resources.BatchCatErr, Err().Number, Err().Description)
                        LogError(0, sSource, Err().Erl, sMessage, True)
                        Exit Sub
                    End Try
                    If oProfileCapture.UserProfileID = 1 Then
                        Me.chkLinkedUserOnly.Enabled = True
                        Me.GroupBox2.Enabled = True
                    Else
                        Me.chkLinkedUserOnly.Enabled = False
                        Me.GroupBox2.Enabled = False
                    End If
                End Using
            Else
                Me.GroupBox2.Enabled = False
                Me.chkLinkedUserOnly.Enabled = False
            End If
        Else
            Me.GroupBox2.Enabled = False
            Me.chkLinkedUserOnly.Enabled = False
        End If

        UpdateBtnStatsDBApply()

    End Sub

    ''' <summary>
    ''' Recomputes the statistics Apply button whenever the statistics control reports a
    ''' configuration change.
    ''' </summary>
    Public Sub ctlStatsSqlServer_ConfigurationChanged() Handles ctlStatsSqlServer.ConfigurationChanged
        UpdateBtnStatsDBApply()
    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Opens the batch editor for the selected row, or the first row when nothing is selected.
    ''' Batches suspended during export, import or recognition are refused with a message. The
    ''' editor is disposed in the inner Finally, and the outer Finally restores the cursor.
    ''' </summary>
    Private Sub btnEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnEdit.Click
        Dim oBatchInfoEditor As BatchInfoEditor = Nothing
        Dim oItem As ListViewItem

        Try
            oBatchInfoEditor = New BatchInfoEditor
            Cursor = System.Windows.Forms.Cursors.WaitCursor

            If lstBIE.SelectedItems.Count = 0 Then
                ' On an empty list this throws ArgumentOutOfRangeException, which none of the
                ' Catch clauses below handles.
                oItem = lstBIE.Items.Item(0)
            Else
                oItem = lstBIE.SelectedItems.Item(0)
            End If

            If Not oItem Is Nothing Then
                Try
                    ' The row's Tag holds the batch ID. An InvalidBatchIdException here goes to
                    ' the outer Catch, which refreshes the tab.
                    oBatchInfoEditor.SetSelectedBatch(CInt(oItem.Tag))

                    If oBatchInfoEditor.GetSelBatchState = DORVOLINBatchState.SuspendedDuringExport _
                        Or oBatchInfoEditor.GetSelBatchState = DORVOLINBatchState.SuspendedDuringImport _
                        Or oBatchInfoEditor.GetSelBatchState = DORVOLINBatchState.SuspendedDuringKamRecognition Then
                        Dim sMsg As String = String.Format(My.Resources.Resources.CannotEditBatch, oItem.Text, oBatchInfoEditor.GetSelBatchStatusString())
                        ShowMsgBox(sMsg, MsgBoxStyle.Exclamation)
                        Exit Sub
                    Else
                        frmBIEEdit.EditBatchInfo(oBatchInfoEditor)
                    End If
                Finally
                    oBatchInfoEditor.Dispose()
                End Try
            End If

        Catch ex As InvalidBatchIdException
            ShowMsgBox(My.Resources.Resources.BIFBatchHasBeenDeleted, MsgBoxStyle.Exclamation)

            '-- Still want to see the tab...
            InitBIETab(oBatchInfoEditor)
            lstBIE.Focus()

            ' Guards against a list that is empty after the refresh.
            If (lstBIE.Items.Count > 0) Then
                lstBIE.Items.Item(0).Selected = True
            End If
        Catch ex As COMException
            ShowMsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Finally
            Cursor = System.Windows.Forms.Cursors.Default
        End Try
    End Sub

#End Region

#End Region

End Class

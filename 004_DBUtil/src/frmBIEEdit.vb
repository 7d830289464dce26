Option Strict Off
Option Explicit On

Imports System.IO

Friend Class frmBIEEdit
	Inherits System.Windows.Forms.Form
	'Set to True if the user modifies any values
	Public g_bChangesMade As Boolean

	'Used in btnCancel_Click(). Set to True to prevent the form from closing when
	'the user chooses to keep changes open.
	Private m_bDoNotClose As Boolean = False
	
	'Remember the old selection index to revert to in case the user
	'cancels the save dialog.
	Public g_nComboIndex As Integer

	'For FolderBrowserDialog
	Private m_oBrowseDialog As New FolderBrowserDialog

	'Will also need this reference
	Private m_oBIE As BatchInfoEditor
	
	Public Sub EditBatchInfo(ByRef oBIE As BatchInfoEditor)
		' Set before ShowDialog because OnLoad reads from m_oBIE.
		m_oBIE = oBIE
        Galtarix.RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens(Me)
        Me.ShowDialog()
	End Sub
	
	Private Sub btnBrowseImg_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBrowseImg.Click
		' The shared dialog opens at the box's current path. On Cancel the box keeps its text; a
		' picked path raises TextChanged and marks changes.
		m_oBrowseDialog.SelectedPath = txtRelDir.Text
		m_oBrowseDialog.Description = My.Resources.Resources.ImgDlg
		If m_oBrowseDialog.ShowDialog = Windows.Forms.DialogResult.OK Then _
			txtRelDir.Text = m_oBrowseDialog.SelectedPath
	End Sub

	Private Sub btnBrowseOCR_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBrowseOCR.Click
		m_oBrowseDialog.SelectedPath = txtTxtDir.Text
		m_oBrowseDialog.Description = My.Resources.Resources.OCRDlg
		If m_oBrowseDialog.ShowDialog = Windows.Forms.DialogResult.OK Then _
			txtTxtDir.Text = m_oBrowseDialog.SelectedPath
	End Sub

	Private Sub btnBrowsePDF_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBrowsePDF.Click
		m_oBrowseDialog.SelectedPath = txtPDFDir.Text
		m_oBrowseDialog.Description = My.Resources.Resources.PDFDlg
		If m_oBrowseDialog.ShowDialog = Windows.Forms.DialogResult.OK Then _
			txtPDFDir.Text = m_oBrowseDialog.SelectedPath
	End Sub

	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
		' btnCancel also carries DialogResult.Cancel, which closes the modal form by itself.
		' m_bDoNotClose lets OnFormClosing cancel that close when the user answers No.
		If DiscardChangesPrompt Then Me.Close() Else m_bDoNotClose = True
	End Sub

	''' <summary>
	''' Returns False only when the user answers No. With no changes it returns True without asking,
	''' and any other answer clears the flag, so a second call while closing does not ask again.
	''' </summary>
	Private Function DiscardChangesPrompt() As Boolean
		DiscardChangesPrompt = True
		If g_bChangesMade Then
			Select Case MsgBox(My.Resources.Resources.CancelChangesPrompt, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.CancelChangesDlg)
				Case MsgBoxResult.No
					DiscardChangesPrompt = False
				Case Else
					SetChanges(False)
			End Select
		End If
	End Function
	
	Private Function SaveChangesPrompt(ByRef nDocIdx As Integer) As Boolean
		'Returns True if
		'     1) There are no changes 
		'  or 2) User did not save the changes
		'  or 3) The changes were saved
		'Returns False if the save was blocked.
		If g_bChangesMade Then
            Select Case MsgBox(My.Resources.Resources.SaveChangesPrompt, MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.SaveChangesDlg)
                Case MsgBoxResult.Yes
                    SaveChanges(nDocIdx)
                    SaveChangesPrompt = Not g_bChangesMade
                Case Else
                    SaveChangesPrompt = True
            End Select
        Else
            SaveChangesPrompt = True
        End If
	End Function

	Private Sub SaveChanges(ByRef nDocIdx As Integer)
		Dim strDocClass As String

		Dim bSaveDirsEnabled As Boolean = True
		Dim bUserOK As Boolean
		
		'Trim everything so it's less confusing
		txtConnStr.Text = Trim(txtConnStr.Text)
		' Each trim that alters a box raises TextChanged and sets the change flag again.
		txtRelDir.Text = Trim(txtRelDir.Text)
		txtTxtDir.Text = Trim(txtTxtDir.Text)
		txtPDFDir.Text = Trim(txtPDFDir.Text)
		
		Try
			Cursor = Cursors.WaitCursor
			
			'Only do the relative dir checks for batch ver. 3 and UP
			If m_oBIE.GetSelBatchRelVer <> 2 Then
				'If the directory doesn't exist, ask if it should be created
				bUserOK = CheckCreateDir(txtRelDir.Text) AndAlso CheckCreateDir(txtTxtDir.Text) AndAlso CheckCreateDir(txtPDFDir.Text)
				
				' Declining to create a folder still lets the save go ahead. Only a failed
				' CreateDirectory blocks it, and AndAlso skips the remaining folders after the
				' first failure.
				bSaveDirsEnabled = bUserOK
			End If
			
			' When the save is blocked, nothing is written and g_bChangesMade stays True, so
			' closing will still ask about discarding.
			If bSaveDirsEnabled Then
				'Save changes to the database
				If nDocIdx < 0 Then nDocIdx = DCCombo.SelectedIndex
				' A negative index, as Apply and OK pass, means the current selection.
				strDocClass = DCCombo.Items.Item(nDocIdx).ToString
                m_oBIE.DBWrite(strDocClass, txtConnStr.Text, txtRelDir.Text, txtTxtDir.Text, txtPDFDir.Text)
				SetChanges(False)
			End If
			
		Finally
			Cursor = Cursors.Default
		End Try
		
	End Sub

	''' <summary>
	''' Returns True for an empty path, an existing folder, a declined prompt or a created folder.
	''' It returns False only when CreateDirectory throws one of the four caught types, after the
	''' message is shown; other exceptions pass to the caller.
	''' </summary>
	Private Function CheckCreateDir(ByRef strPath As String) As Boolean
		'pass the dir info inside a string var.
		Dim vDlgInput As MsgBoxResult
		CheckCreateDir = True
		
		'See if user wants to create the dir
		If (Not String.IsNullOrEmpty(strPath)) AndAlso (Not System.IO.Directory.Exists(strPath)) Then
			vDlgInput = MsgBox(String.Format(My.Resources.Resources.CreateDirPrompt, strPath), MsgBoxStyle.Question + MsgBoxStyle.YesNo, My.Resources.Resources.CreateDirDlg)
			
			If vDlgInput = MsgBoxResult.Yes Then
				'Try to create the dir
				Try
					System.IO.Directory.CreateDirectory(strPath)
				Catch io_Ex As System.IO.IOException
					Dim strMessage As String = io_Ex.Message
					ShowInvalidPathBox(strMessage)
					CheckCreateDir = False
				Catch ua_Ex As System.UnauthorizedAccessException
					Dim strMessage As String = ua_Ex.Message
					ShowInvalidPathBox(strMessage)
				  CheckCreateDir = False
			    Catch ae_Ex As System.ArgumentException
				    Dim strMessage As String = ae_Ex.Message
				    ShowInvalidPathBox(strMessage)
				    CheckCreateDir = False
                Catch se_Ex As System.Security.SecurityException
                    Dim strMessage As String = se_Ex.Message
                    ShowInvalidPathBox(strMessage)
                    CheckCreateDir = False

                End Try
			End If
		End If
	End Function

	Private Sub ShowInvalidPathBox(ByRef strMsg As String)
		MsgBox(String.Format(My.Resources.Resources.InvalidPath, strMsg), MsgBoxStyle.Exclamation, frmMain.Text)
	End Sub

	Private Sub btnApply_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnApply.Click
		SaveChanges(-1)
	End Sub

	Private Sub btnOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnOK.Click
		' If the save was blocked, the changes stay flagged, so Close leads to the discard prompt
		' in OnFormClosing.
		SaveChanges(-1)
		Me.Close()
	End Sub

	''' <summary>
	''' This handler runs again when SelectedIndex is set back below, but then the indexes match and
	''' nothing happens.
	''' </summary>
	Private Sub DCCombo_SelectedIndexChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DCCombo.SelectedIndexChanged
		If g_nComboIndex <> DCCombo.SelectedIndex Then
            ' The old index is passed so that saved values are written to the document class they
            ' were typed for, not to the newly selected one.
            If SaveChangesPrompt(g_nComboIndex) Then
                'No changes pending, or they were saved or discarded
                DisplayCurrValues()
                g_nComboIndex = DCCombo.SelectedIndex
            Else
                'The save was blocked
                DCCombo.SelectedIndex = g_nComboIndex
            End If
        End If
    End Sub


    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim lstDocClasses As List(Of String)

        Cursor = Cursors.WaitCursor

        Try
            lblCurrBatchClass.Text = m_oBIE.GetSelBatchClass
            DCCombo.Items.Clear()

            lstDocClasses = m_oBIE.GetSelBatchDocClasses
            If lstDocClasses.Count < 1 Then
                ' The placeholder keeps index 0 valid for the selection and the read below.
                DCCombo.Items.Add(My.Resources.Resources.None)
                'Disable buttons
                btnOK.Enabled = False
                btnApply.Enabled = False
                lblConnStr.Enabled = False
                txtConnStr.Enabled = False
                FrameImageFiles.Enabled = False
                lblRelDirImg.Enabled = False
                txtRelDir.Enabled = False
                btnBrowseImg.Enabled = False
                FrameOCRFT.Enabled = False
                lblRelDirOCR.Enabled = False
                txtTxtDir.Enabled = False
                btnBrowseOCR.Enabled = False
                FramePFFFiles.Enabled = False
                lblRelDirPDF.Enabled = False
                txtPDFDir.Enabled = False
                btnBrowsePDF.Enabled = False
            Else
                For Each strDocClass As String In lstDocClasses
                    DCCombo.Items.Add(strDocClass)
                Next
            End If
            ' g_nComboIndex is still 0 on first load, so this selection change skips the save
            ' prompt; the values come from the call below.
            DCCombo.SelectedIndex = 0
            DisplayCurrValues()
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

	
	Private Sub DisplayCurrValues()
        Dim strDocClass As String
		Dim strConnStr As String = String.Empty
		Dim strRelDir As String = String.Empty
		Dim strTxtDir As String = String.Empty
		Dim strPDFDir As String = String.Empty
		
		Cursor = Cursors.WaitCursor
		Try
			'Read the db values for the class
            strDocClass = DCCombo.Items.Item(DCCombo.SelectedIndex).ToString
            m_oBIE.DBRead(strDocClass, strConnStr, strRelDir, strTxtDir, strPDFDir)
			'Plug info into the form
			txtConnStr.Text = strConnStr
			txtRelDir.Text = strRelDir
			txtTxtDir.Text = strTxtDir
			txtPDFDir.Text = strPDFDir
            ' Filling the boxes raised TextChanged and marked changes; this clears the flag so
            ' freshly read values count as unchanged.
            SetChanges(False)
        Finally
			Cursor = Cursors.Default
		End Try
	End Sub
	
	''' <summary>
	''' OK and Apply follow the change flag, so both are enabled only while there are unsaved edits.
	''' </summary>
	Private Sub SetChanges(ByRef bFlag As Boolean)
		'Prevents excessive updates by checking
		'the changed flag before updating it
		If g_bChangesMade <> bFlag Then
            Me.g_bChangesMade = bFlag
            btnApply.Enabled = bFlag
            btnOK.Enabled = bFlag
        End If
    End Sub

    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        'Always call the base class at the beginning of an override
        MyBase.OnFormClosing(e)

        If e.CloseReason = CloseReason.UserClosing Then
            'Keep the form open if the user does not want to discard the changes

            If DiscardChangesPrompt() = False Then e.Cancel = True
        Else
            ' Holds the form open once after a Cancel answered No, then resets so the next close
            ' goes through.
            If m_bDoNotClose Then
                e.Cancel = True

                'Set this back to allow user to close form
                m_bDoNotClose = False
            End If
        End If
    End Sub
	
	Private Sub txtConnStr_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtConnStr.TextChanged
		SetChanges(True)
	End Sub

	Private Sub txtPDFDir_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPDFDir.TextChanged
        SetChanges(True)
    End Sub
	
	Private Sub txtRelDir_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtRelDir.TextChanged
		SetChanges(True)
	End Sub

	Private Sub txtTxtDir_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtTxtDir.TextChanged
		SetChanges(True)
	End Sub
	
	Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        Help.Show(156176)
	End Sub
	
	Protected Overrides Sub OnHelpRequested(ByVal hevent As HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        ' F1 is sent to the Help button, and Handled stops the request from reaching parent
        ' controls.
        If Not hevent.Handled Then
            btnHelp.PerformClick()
            hevent.Handled = True
        End If
    End Sub
    
End Class

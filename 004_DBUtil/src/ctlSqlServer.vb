Imports Galtarix.IObroVia

Class ctlSqlServer
	Inherits DatabaseConfigurationControl
	''' <summary>
	''' This is set only by Install.
	''' </summary>
	Public m_bCreateDb As System.Windows.Forms.CheckState
	Dim m_strServerName As String
	Dim m_bSqlAuthentication As Boolean
	Dim m_strDatabaseName As String

	''PROPERTIES

	'Displays or hides the BatchStorageOption checkbox
	<System.ComponentModel.Description("ShowBatchStorageOption"), System.ComponentModel.Category("UserProperties"), System.ComponentModel.Browsable(True)> Public Property ShowBatchStorageOption() As Boolean
		Get
			' Visible reads False while the control's parent is hidden, even if it was set to
			' True.
			ShowBatchStorageOption = Me.chkBatchStorageOption.Visible
		End Get
		Set(value As Boolean)
			Me.chkBatchStorageOption.Visible = value
		End Set
	End Property

	''PUBLIC FUNCTIONS

	' Init Method:
	' Used to display values in the property sheet.
	Public Sub Init(ByRef oDorvolinConfig As IDorvolinConfig)
		cboDBServerName.Text = oDorvolinConfig.SqlServerInstance
		txtDBDatabaseName.Text = oDorvolinConfig.SqlDatabase
		If oDorvolinConfig.IsCreatedDatabase Then
			chkCreateNewDatabase.CheckState = System.Windows.Forms.CheckState.Checked
		Else
			chkCreateNewDatabase.CheckState = System.Windows.Forms.CheckState.Unchecked
		End If
		' Any mode other than exactly "SqlServer" is treated as Windows authentication.
		If oDorvolinConfig.SqlAuthenticationMode = "SqlServer" Then
			' Setting Checked fires CheckedChanged, which updates the enabled fields and raises
			' ConfigurationChanged during Init.
			optDBSqlServerAuth.Checked = True
			txtDBAuthLoginID.Text = oDorvolinConfig.SqlUserID
			txtDBAuthPassword.Text = oDorvolinConfig.SqlPassword
			m_bSqlAuthentication = True
		Else
			optDBWindowsAuth.Checked = True
			' The login and password boxes keep whatever text they already had.
			m_bSqlAuthentication = False
		End If

		Me.chkBatchStorageOption.CheckState = IIf(oDorvolinConfig.BatchStorageOption, System.Windows.Forms.CheckState.Checked, System.Windows.Forms.CheckState.Unchecked)
	End Sub

	' Servers Enumeration Method:
	' Used to populate the ComboBox with the list of server instances
	Public Sub LoadServers(ByVal oServers As List(Of String))
		' Items are appended to the existing list, so calling this again adds duplicate entries.
		For Each Server As Object In oServers
			cboDBServerName.Items.Add(Server)
		Next
	End Sub

	' Install Method:
	' Handles actual install/upgrade process.
	Public Sub Install(ByRef oDorvolinConfig As IDorvolinConfig, ByVal bUSGCBCompliant As Boolean)
		Dim strDBMSServer, strDBMSDB As String

		strDBMSServer = Trim(cboDBServerName.Text)
		strDBMSDB = Trim(txtDBDatabaseName.Text)

		' The installer receives oDorvolinConfig, so the target server, database and login are stored
		' on it before installing.
		oDorvolinConfig.SetDbmsSqlServer(strDBMSServer, strDBMSDB, optDBSqlServerAuth.Checked, _
			txtDBAuthLoginID.Text, txtDBAuthPassword.Text)
		Using oInstaller As New clsDatabaseInstaller
			' This is recorded before installing, so it holds the chosen state even if the
			' installer throws.
			m_bCreateDb = chkCreateNewDatabase.CheckState
			If chkCreateNewDatabase.CheckState = System.Windows.Forms.CheckState.Checked Then
				'if have to create the database
				oInstaller.CreateDatabase(oDorvolinConfig, bUSGCBCompliant)
			Else
				'the database already exists
				oInstaller.InstallExistingDatabase(oDorvolinConfig, bUSGCBCompliant)
			End If
		End Using

		' This is written only after the installer returns, so an install exception leaves the
		' stored option unchanged.
		oDorvolinConfig.BatchStorageOption = (Me.chkBatchStorageOption.CheckState = System.Windows.Forms.CheckState.Checked)
	End Sub

	' ApplyChanges Method:
	' Moves the database, changes the authentication, or moves to a new database
	Public Function ApplyChanges(ByVal oDorvolinConfig As IDorvolinConfig) As Boolean
		m_oDorvolinConfig = oDorvolinConfig
		m_strServerName = Trim(cboDBServerName.Text)
		m_strDatabaseName = Trim(txtDBDatabaseName.Text)
		m_bSqlAuthentication = optDBSqlServerAuth.Checked

		'Check that there are no batches in progress and remove batches that are no longer referenced on the [Files] table
		If CheckBatchesInProgress() Then
			If CheckIfOkToMove() Then
				'move the database
				ApplyMove()
			Else
				ApplyNonMoveChanges()
			End If
			' This returns True for both a move and an in-place change. Failures surface as
			' exceptions, not as False.
			ApplyChanges = True
		Else
			ApplyChanges = False
		End If
	End Function

	'Verify that dialog inputs can form a legal server/database combination
	Public Sub ValidateInputs()

		' Verify that server name is not blank
		If Not clsDatabaseValidator.ValidateComboBoxNotNull(cboDBServerName, My.Resources.DbEnterServer) Then
			Throw New DbInputsInvalidException()
		End If

		'Verify that database name is not blank
		If Not clsDatabaseValidator.ValidateDatabaseName(txtDBDatabaseName, My.Resources.DbEnterDatabaseName) Then
			Throw New DbInputsInvalidException()
		End If

		'Verify that user name is not blank if using database login
		If optDBSqlServerAuth.Checked Then
			' Only the login ID is required; a blank password passes.
			If Not clsDatabaseValidator.ValidateTextBoxNotNull(txtDBAuthLoginID, My.Resources.DbEnterLoginID) Then
				Throw New DbInputsInvalidException()
			End If
		End If
	End Sub

	''EVENT HANDLES

	Private Sub optDBSqlServerAuth_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDBSqlServerAuth.CheckedChanged
		' Both radios raise CheckedChanged on a switch. Only the newly checked one acts, so
		' ConfigurationChanged fires once.
		If optDBSqlServerAuth.Checked = True Then
			lblDBAuthLoginID.Enabled = True
			txtDBAuthLoginID.Enabled = True
			lblDBAuthPassword.Enabled = True
			txtDBAuthPassword.Enabled = True

			RaiseEvent ConfigurationChanged()
		End If
	End Sub

	Private Sub optDBWindowsAuth_CheckedChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles optDBWindowsAuth.CheckedChanged
		If optDBWindowsAuth.Checked = True Then
			lblDBAuthLoginID.Enabled = False
			txtDBAuthLoginID.Enabled = False
			lblDBAuthPassword.Enabled = False
			txtDBAuthPassword.Enabled = False

			RaiseEvent ConfigurationChanged()
		End If
	End Sub

	''PRIVATE FUNCTIONS

	'Determine whether a database should be moved or modified in place
	Private Function CheckIfOkToMove() As Boolean
		Dim bDifferentServer As Boolean
		Dim bDifferentDatabase As Boolean

		' vbTextCompare ignores case, so "Srv\Inst" and "SRV\INST" count as the same server and do
		' not cause a move.
		bDifferentServer = StrComp(m_strServerName, g_oBatchCatDBAdmin.Server, vbTextCompare) <> 0
		bDifferentDatabase = StrComp(m_strDatabaseName, g_oBatchCatDBAdmin.DatabaseName, vbTextCompare) <> 0

		' A main database that is not on SQL Server is always moved, even if the names match.
		' Otherwise a move happens only when the server or the database name differs.
		Return (Not m_oDorvolinConfig.IsDBMSSqlServer) Or bDifferentServer Or bDifferentDatabase
	End Function

	'Check that there are no batches in progress and remove batches that are no longer referenced on the [Files] table
	Private Function CheckBatchesInProgress() As Boolean
		Return clsDatabaseValidator.CheckBatchesInProgress(m_oDorvolinConfig, chkBatchStorageOption.Checked)
	End Function

	'Move housekeeping data to the specified SQL Server database
	Private Sub ApplyMove()
		Dim oMoveFiles As Galtarix.IKdoLib.KdoMoveTransaction

		'check that the server is not AppCaptureX
		CheckIfIsLegalSqlServerName()

		'change batch storage option if necessary
		ApplyBatchStorageOption()

		oMoveFiles = New Galtarix.IKdoLib.KdoMoveTransaction
		' The COM object is released when the Using block ends, including when the move throws.
		Using oMoveFilesDisposer As New ComDisposer(oMoveFiles)

			'initialize the KdoMoveTransaction object
			If chkCreateNewDatabase.Checked Then
				oMoveFiles.InitializeSqlServer(m_strServerName, m_strDatabaseName, _
						m_bSqlAuthentication, txtDBAuthLoginID.Text, txtDBAuthPassword.Text)
			Else
				oMoveFiles.InitializeExistingSqlServer(m_strServerName, m_strDatabaseName, _
						m_bSqlAuthentication, txtDBAuthLoginID.Text, txtDBAuthPassword.Text)
			End If

			'fill the object with the tables, rows, and columns to move
			Using oDataArch As New frmDataArchitecture
				' Only the mode is passed here. The login and password reach the target through
				' the move transaction set up above.
				oDataArch.ChangeAuthentication(m_bSqlAuthentication, Nothing, Nothing)

				oDataArch.DoMove(oMoveFiles)
			End Using
		End Using
	End Sub

	'Determine whether the server name is a legal SQL Server instance
	Private Sub CheckIfIsLegalSqlServerName()
		Using oDataArch As New frmDataArchitecture

			'if sql server is server then error
			If Not oDataArch.IsLegalSqlServerName(m_strServerName) Then
				Throw New DbConfigInvalidSqlServerInstanceException()
			End If

		End Using
	End Sub

	'Make sure that the batch storage option is correct
	Private Sub ApplyBatchStorageOption()
		frmDataArchitecture.ChangeBatchStorageOption(m_oDorvolinConfig.BatchStorageOption, chkBatchStorageOption.Checked)
	End Sub

	'Handles changes other than moving the database or creating a new one
	Private Sub ApplyNonMoveChanges()
		'change the authentications
		Using oDataArch As New frmDataArchitecture
			oDataArch.ChangeAuthentication(m_bSqlAuthentication, txtDBAuthLoginID.Text, txtDBAuthPassword.Text)
		End Using

		'change Batch Storage option if necessary
		ApplyBatchStorageOption()
	End Sub


	Private Sub txtDBDatabaseName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBDatabaseName.TextChanged
		RaiseEvent ConfigurationChanged()
	End Sub

	Private Sub txtDBAuthLoginID_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBAuthLoginID.TextChanged
		RaiseEvent ConfigurationChanged()
	End Sub

	Private Sub txtDBAuthPassword_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDBAuthPassword.TextChanged
		RaiseEvent ConfigurationChanged()
	End Sub

	Private Sub cboDBServerName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cboDBServerName.TextChanged
		RaiseEvent ConfigurationChanged()
	End Sub

	Private Sub chkBatchStorageOption_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkBatchStorageOption.CheckStateChanged
		RaiseEvent ConfigurationChanged()
	End Sub

	Private Sub chkCreateNewDatabase_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkCreateNewDatabase.CheckStateChanged
		RaiseEvent ConfigurationChanged()
	End Sub

	Private Function CheckIfOkToMoveStats() As Boolean
		Dim bDifferentServer As Boolean
		Dim bDifferentDatabase As Boolean

		bDifferentServer = StrComp(m_strServerName, m_oDorvolinConfig.StatsSqlServerInstance, vbTextCompare) <> 0
		bDifferentDatabase = StrComp(m_strDatabaseName, m_oDorvolinConfig.StatsSqlDatabase, vbTextCompare) <> 0

		Return (Not m_oDorvolinConfig.StatsUseSeparateDB) Or (m_oDorvolinConfig.StatsUseSeparateDB And
			m_oDorvolinConfig.StatsDBMS <> "SQL-Server") Or bDifferentServer Or bDifferentDatabase
	End Function

	Private Sub ApplyStatsMove(ByVal eStatsMoveOption As frmDataArchitecture.StatsMoveOptions, _
			ByVal bDeleteOldStatsData As Boolean, ByVal bFromACSystem As Boolean)
		Dim oStatsMove As Galtarix.IKdoLib.KdoStatsMoveTransaction

		CheckIfIsLegalSqlServerName()

		oStatsMove = New Galtarix.IKdoLib.KdoStatsMoveTransaction
		Using oStatsMoveDisposer As New ComDisposer(oStatsMove)

			'initialize the KdoStatsMoveTransaction object
			If chkCreateNewDatabase.Checked Then
				oStatsMove.InitializeSqlServer(m_strServerName, m_strDatabaseName, _
						m_bSqlAuthentication, txtDBAuthLoginID.Text, txtDBAuthPassword.Text)
			Else
				oStatsMove.InitializeExistingSqlServer(m_strServerName, m_strDatabaseName, _
						m_bSqlAuthentication, txtDBAuthLoginID.Text, txtDBAuthPassword.Text)
			End If

			'fill the object with the tables, rows, and columns to move
			Using oDataArch As New frmDataArchitecture
				oDataArch.ChangeAuthentication(m_bSqlAuthentication, Nothing, Nothing)
				oDataArch.DoStatsMove(True, oStatsMove, eStatsMoveOption, bDeleteOldStatsData, _
						bFromACSystem)
			End Using

			If chkCreateNewDatabase.Checked Then
				' This is reached only if DoStatsMove returns, so a failed move leaves
				' StatsIsCreatedDatabase unchanged.
				m_oDorvolinConfig.StatsIsCreatedDatabase = True
			Else
				m_oDorvolinConfig.StatsIsCreatedDatabase = False
			End If

		End Using
	End Sub

	' ApplyStatsChanges Method:
	' Moves the database, changes the authentication, or moves to a new database
	Public Function ApplyStatsChanges(ByVal oDorvolinConfig As IDorvolinConfig, _
			ByVal eStatsMoveOption As frmDataArchitecture.StatsMoveOptions, _
			ByVal bDeleteOldStatsData As Boolean) As Boolean
		Dim bFromACSystem As Boolean
		m_oDorvolinConfig = oDorvolinConfig
		' This must be read before the move, because it records whether the stats currently live
		' in the main database.
		bFromACSystem = Not oDorvolinConfig.StatsUseSeparateDB
		m_strServerName = Trim(cboDBServerName.Text)
		m_strDatabaseName = Trim(txtDBDatabaseName.Text)
		m_bSqlAuthentication = optDBSqlServerAuth.Checked

		If CheckIfOkToMoveStats() Then
			'move the database
			ApplyStatsMove(eStatsMoveOption, bDeleteOldStatsData, bFromACSystem)
		Else
			Using oDataArch As New frmDataArchitecture
				oDataArch.ChangeAuthentication(m_bSqlAuthentication, Nothing, Nothing)
			End Using
			' The in-place stats path stores the new login on the config itself. The password is
			' stored even under Windows authentication.
			m_oDorvolinConfig.StatsSqlAuthentication = m_bSqlAuthentication
			m_oDorvolinConfig.StatsSqlUserID = txtDBAuthLoginID.Text
			m_oDorvolinConfig.StatsSqlPassword = txtDBAuthPassword.Text
		End If
		ApplyStatsChanges = True
	End Function

	Public Event ConfigurationChanged()

End Class

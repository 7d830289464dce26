Imports Galtarix
Imports Galtarix.IKdoLib

Partial Friend Class ctlOracle
  Inherits DatabaseConfigurationControl

  ''' <summary>
  ''' Trimmed values set by ApplyChanges or ApplyStatsChanges; the check methods read them, so these
  ''' must be assigned first.
  ''' </summary>
  Dim m_strServiceName As String
  Dim m_strUserID As String

  '
  '    Init:
  '    Initialize with the given config object.
  '
  Public Sub Init(ByRef oDorvolinConfig As IObroVia.IDorvolinConfig)
    ' Setting each box raises TextChanged, so loading raises ConfigurationChanged up to three
    ' times.
    txtServiceName.Text = oDorvolinConfig.OracleServiceName
    txtUserID.Text = oDorvolinConfig.OracleUserID
    txtPassword.Text = oDorvolinConfig.OraclePassword
  End Sub
  '/* OracleInit */

  '
  '    Install:
  '    Install to existing Oracle database.
  '
  Public Sub Install(ByVal oDorvolinConfig As IObroVia.IDorvolinConfig, ByVal bUSGCBCompliant As Boolean)
    Dim strServiceName As String
    ' Only the service name is trimmed; user ID and password go through as typed.
    strServiceName = Trim(txtServiceName.Text)
    oDorvolinConfig.SetDbmsOracle(strServiceName, txtUserID.Text, txtPassword.Text)

    Using installer As New clsDatabaseInstaller
      installer.InstallExistingDatabase(oDorvolinConfig, bUSGCBCompliant)
    End Using

  End Sub
  '/* OracleInstall */

  Public Function ApplyChanges(ByVal oDorvolinConfig As IObroVia.IDorvolinConfig) As Boolean
    ' CheckIfOkToMove reads this field, so it must be set before that call.
    m_oDorvolinConfig = oDorvolinConfig

    m_strServiceName = Trim(txtServiceName.Text)
    m_strUserID = Trim(txtUserID.Text)

    ' A False result means no move was attempted: either batches in progress stopped it, or the
    ' target equals the stored service name and user.
    If CheckIfOkToMove() = False Then
      Return False
    End If

    ' Runs after the move check, so an unchanged target returns False without validating the name.
    CheckIfIsLegalServiceName()

    ' Perform the move to Oracle
    Dim oKdoMoveTransaction As KdoMoveTransaction = New KdoMoveTransaction()
    Using oDisposer As New ComDisposer(oKdoMoveTransaction)
      oKdoMoveTransaction.InitializeOracle(m_strServiceName, txtUserID.Text, txtPassword.Text)

      Using frm As New frmDataArchitecture()
        Dim bUseWindowsAuth As Boolean = True

        If oDorvolinConfig.IsDBMSSqlServer Then
          If oDorvolinConfig.SqlAuthenticationMode <> "SqlServer" Then
            bUseWindowsAuth = False
          End If
        End If

        frm.ChangeAuthentication(bUseWindowsAuth, Nothing, Nothing)
        frm.DoMove(oKdoMoveTransaction)
      End Using
    End Using
    Return True
  End Function

  ' Unlike other custom Config Controls, this does not external app to call it
  ' It is only embedded in the dbadmin or DataArchitecture (aka Service Impacts page)
  ' in which case callers consider raising their error messages.
  Public Sub ValidateInputs()
    ' Failures throw rather than return False; the password is not checked and may be empty.
    If clsDatabaseValidator.ValidateTextBoxNotNull(txtServiceName, My.Resources.DbEnterServiceName) = False Then
      Throw New DbInputsInvalidException
    End If

    If clsDatabaseValidator.ValidateTextBoxNotNull(txtUserID, My.Resources.DbEnterLoginID) = False Then
      Throw New DbInputsInvalidException
    End If

  End Sub
  '/* ValidateInputs */

  Private Function CheckIfOkToMove() As Boolean
    ' If batches are on hold, warn the user that the data will be put offline
    Dim eResult As Boolean = clsDatabaseValidator.CheckBatchesInProgress(m_oDorvolinConfig, True)

    If Not eResult Then
      Return False
    End If

    ' If we're moving to the same Oracle database and same schema user then don't bother
    If (m_oDorvolinConfig.IsDBMSOracle = False Or
        m_strServiceName <> m_oDorvolinConfig.OracleServiceName Or
        m_strUserID <> m_oDorvolinConfig.OracleUserID) Then
      Return True
    End If
    Return False
  End Function

  Private Sub CheckIfIsLegalServiceName()
    Using form As New frmDataArchitecture
      If Not frmDataArchitecture.IsLegalSqlServerName(m_strServiceName) Then
        Throw New DbConfigInvalidSqlServerInstanceException
      End If
    End Using
  End Sub

  Private Sub txtPassword_TextChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles txtPassword.TextChanged
    RaiseEvent ConfigurationChanged()
  End Sub

  Private Sub txtServiceName_TextChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles txtServiceName.TextChanged
    RaiseEvent ConfigurationChanged()
  End Sub

  Private Sub txtUserID_TextChanged(eventSender As System.Object, eventArgs As System.EventArgs) Handles txtUserID.TextChanged
    RaiseEvent ConfigurationChanged()
  End Sub

  Public Function ApplyStatsChanges(ByVal oDorvolinConfig As IObroVia.IDorvolinConfig, ByVal eStatsMoveOption As frmDataArchitecture.StatsMoveOptions, ByVal bDeleteOldStatsData As Boolean) As Boolean
    m_oDorvolinConfig = oDorvolinConfig

    ' Using a separate Statistics database is the exception here.
    Dim blnStatsSeparateDBNotChanging As Boolean = Not oDorvolinConfig.StatsUseSeparateDB

    m_strServiceName = Trim(txtServiceName.Text)
    m_strUserID = Trim(txtUserID.Text)

    ' Unlike the main data move, no batches-in-progress check runs before moving statistics.
    Dim bOKtoMove = CheckIfOkToMoveStats()
    If Not bOKtoMove Then
      Return False
    End If

    CheckIfIsLegalServiceName()

    Dim oKdoStatsMoveTransaction As KdoStatsMoveTransaction = New KdoStatsMoveTransaction
    Using oDisposer As New ComDisposer(oKdoStatsMoveTransaction)

      oKdoStatsMoveTransaction.InitializeOracle(m_strServiceName, m_strUserID, txtPassword.Text)

      Using frm As New frmDataArchitecture

        Dim bUseWindowsAuth As Boolean = True
        If oDorvolinConfig.StatsIsDBMSSqlServer Then
          If oDorvolinConfig.StatsSqlAuthentication = False Then
            bUseWindowsAuth = False
          End If
        End If

        frm.ChangeAuthentication(bUseWindowsAuth, Nothing, Nothing)

        frm.DoStatsMove(True, oKdoStatsMoveTransaction, eStatsMoveOption, bDeleteOldStatsData, blnStatsSeparateDBNotChanging)

      End Using

      ' Now that Stats is installed set the flag that determines whether the Create Stats database button
      ' is enabled.
      m_oDorvolinConfig.StatsIsCreatedDatabase = False

    End Using

    Return True
  End Function

  Private Function CheckIfOkToMoveStats() As Boolean
    ' If we're moving to the same Oracle database and same schema user then don't bother
    If (m_oDorvolinConfig.StatsIsDBMSOracle = False Or
        m_strServiceName <> m_oDorvolinConfig.StatsOracleServiceName Or
        m_strUserID <> m_oDorvolinConfig.StatsOracleUserID) Then
      Return True
    End If
    Return False
  End Function

  Public Event ConfigurationChanged()
End Class

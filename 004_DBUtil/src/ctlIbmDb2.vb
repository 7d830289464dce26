Option Strict Off
Option Explicit On
Imports Galtarix.IKdoLib
Imports Galtarix.IObroVia
Imports Galtarix.AbsDB

Partial Friend Class ctlIbmDb2
	Inherits DatabaseConfigurationControl
	
	' Database specific information for the IBM DB2 database server
	Private m_strServerName As String
	Private m_strDatabaseName As String
	Private m_strUserID As String
	
    Public Sub Init(ByRef oDorvolinConfig As IDorvolinConfig)
        ' Put the configuration information in the fields on the screen
        txtServerName.Text = oDorvolinConfig.Db2Server
        txtDatabaseName.Text = oDorvolinConfig.Db2Database
        txtUserID.Text = oDorvolinConfig.Db2UserID
        txtPassword.Text = oDorvolinConfig.Db2Password
	End Sub
	
    ''' <summary>
    ''' Server and database names are trimmed. The login and password are stored exactly as typed.
    ''' </summary>
    Public Sub Install(ByVal oDorvolinConfig As IDorvolinConfig, ByVal bUSGCBCompliant As Boolean)
        ' Retrieve the data that the user has entered.
        Dim strServerName As String = Trim(Me.txtServerName.Text)
        Dim strDatabaseName As String = Trim(Me.txtDatabaseName.Text)

        ' Set the information in the database configuration object.
        oDorvolinConfig.SetDbmsIbmDb2(strServerName, strDatabaseName, _
                Me.txtUserID.Text, Me.txtPassword.Text)

        ' Do the actual install.
        Using oDbInstaller As New clsDatabaseInstaller
            oDbInstaller.InstallExistingDatabase(oDorvolinConfig, bUSGCBCompliant)
        End Using
    End Sub

	Public Function ApplyChanges(ByVal oDorvolinConfig As Galtarix.IObroVia.IDorvolinConfig) As Boolean
		' Set the current database to be an IBM DB2 database.
		
		m_oDorvolinConfig = oDorvolinConfig
		
		' Remember the entered configuration parameters.
		m_strServerName = Trim(txtServerName.Text)
		m_strDatabaseName = Trim(txtDatabaseName.Text)
		m_strUserID = Trim(txtUserID.Text)
		
        ' If any batches are left in some workflow, simply warn about it and hope that the user is sure they want to change the database.
        ' If any batches are still waiting on an external process, we don't want to move.
        If CheckIfOkToMove() Then
            ' Move the database to the instance specified by the user.
            Dim oDbMove As New KdoMoveTransaction()
            ' The COM move object is released when this block ends, after the architecture form is
            ' disposed.
            Using New ComDisposer(oDbMove)

                oDbMove.InitializeIbmDb2(m_strServerName, m_strDatabaseName, txtUserID.Text, txtPassword.Text)
                Using oDataArchitecture As New frmDataArchitecture
                    Dim bSqlAuthentication As Boolean = True
                    ' Only a SQL Server source whose mode is not "SqlServer" turns this off. Any
                    ' other current database, DB2 included, keeps it True.
                    If oDorvolinConfig.IsDBMSSqlServer Then
                        If oDorvolinConfig.SqlAuthenticationMode <> "SqlServer" Then
                            bSqlAuthentication = False
                        End If
                    End If
                    oDataArchitecture.ChangeAuthentication(bSqlAuthentication, Nothing, Nothing)
                    ' Use the existing database for the move.
                    oDataArchitecture.DoMove(oDbMove)
                End Using
            End Using
            ' True means a move ran. False means nothing changed or the user aborted, and the
            ' configuration was not moved.
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Fields are checked in screen order and the first empty one throws. An empty password is
    ''' accepted.
    ''' </summary>
    Public Sub ValidateInputs()
        ' Check all of the input fields to see that they are at least semi-reasonable.

        If Not clsDatabaseValidator.ValidateTextBoxNotNull(Me.txtServerName, My.Resources.Resources.DbEnterServerName) Then
            Throw New DbInputsInvalidException
        End If
        If Not clsDatabaseValidator.ValidateTextBoxNotNull(Me.txtDatabaseName, My.Resources.Resources.DbEnterDb2DatabaseName) Then
            Throw New DbInputsInvalidException
        End If
        If Not clsDatabaseValidator.ValidateTextBoxNotNull(Me.txtUserID, My.Resources.Resources.DbEnterLoginID) Then
            Throw New DbInputsInvalidException
        End If
    End Sub

    ''' <summary>
    ''' The batch check runs first and may ask the user. A refusal returns False before any names
    ''' are compared.
    ''' </summary>
    Private Function CheckIfOkToMove() As Boolean
        ' Verify that we can actually do a move.

        ' If any batches are left in some workflow, simply warn about it and hope that the user is sure they want to change the database.
        ' If any batches are still waiting on an external process, we don't want to move.
        If Not clsDatabaseValidator.CheckBatchesInProgress(m_oDorvolinConfig, True) Then
            ' Something happened that we need to abort (such as the user's decision not to move).
            Return False
        End If

        ' If the database name has not changed, then why are we moving it ?
        Dim bChangedServerName As Boolean = (StrComp(m_strServerName, m_oDorvolinConfig.Db2Server, CompareMethod.Text) <> 0)
        Dim bChangedDatabaseName As Boolean = (StrComp(m_strDatabaseName, m_oDorvolinConfig.Db2Database, CompareMethod.Text) <> 0)
        Dim bChangedUserID As Boolean = (StrComp(m_strUserID, m_oDorvolinConfig.Db2UserID, CompareMethod.Text) <> 0)
        ' A move is needed only when the current database is not DB2 or the server, database or
        ' login differs. Comparison ignores case, so "DB2PROD" and "db2prod" count as unchanged,
        ' and a new password alone never triggers a move.
        Return Not m_oDorvolinConfig.IsDBMSIbmDb2 Or bChangedServerName Or bChangedDatabaseName Or bChangedUserID
    End Function

    Public Event ConfigurationChanged()

    ''' <summary>
    ''' Every edit, including to the password, raises ConfigurationChanged, although a password
    ''' change alone does not cause a move.
    ''' </summary>
    Private Sub txtDatabaseName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtDatabaseName.TextChanged
        RaiseEvent ConfigurationChanged()
    End Sub

    Private Sub txtPassword_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtPassword.TextChanged
        RaiseEvent ConfigurationChanged()
    End Sub

    Private Sub txtServerName_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtServerName.TextChanged
        RaiseEvent ConfigurationChanged()
    End Sub

    Private Sub txtUserID_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtUserID.TextChanged
        RaiseEvent ConfigurationChanged()
    End Sub

    ''' <summary>
    ''' Unlike the main database, no batch-in-progress check is made before moving statistics.
    ''' </summary>
    Private Function CheckIfOkToMoveStats() As Boolean
        ' Verify that we can actually do a move.

        ' If the database name has not changed, then why are we moving it ?
        Dim bChangedServerName As Boolean = StrComp(m_strServerName, m_oDorvolinConfig.StatsIbmDb2Server, CompareMethod.Text) <> 0
        Dim bChangedDatabaseName As Boolean = StrComp(m_strDatabaseName, m_oDorvolinConfig.StatsIbmDb2Database, CompareMethod.Text) <> 0
        Dim bChangedUserID As Boolean = (StrComp(m_strUserID, m_oDorvolinConfig.StatsIbmDb2UserID, CompareMethod.Text) <> 0)
        Return Not m_oDorvolinConfig.StatsIsDBMSIbmDb2 Or bChangedServerName Or bChangedDatabaseName Or bChangedUserID
    End Function


    Public Function ApplyStatsChanges(oDorvolinConfig As IDorvolinConfig, eStatsMoveOption As frmDataArchitecture.StatsMoveOptions, bDeleteOldStatsData As Boolean) As Boolean
        ' Set the current stats database to be an IBM DB2 database.

        m_oDorvolinConfig = oDorvolinConfig
        ' This is read from the statistics configuration as it stands before the move.
        Dim bUseSameDB As Boolean = Not m_oDorvolinConfig.StatsUseSeparateDB

        ' Remember the entered configuration parameters.
        m_strServerName = Trim(txtServerName.Text)
        m_strDatabaseName = Trim(txtDatabaseName.Text)
        m_strUserID = Trim(txtUserID.Text)

        If CheckIfOkToMoveStats() Then
            ' Move the database to the instance specified by the user.
            Dim oDbMove As New KdoStatsMoveTransaction()
            Using New ComDisposer(oDbMove)

                ' The trimmed login is passed here, while the password is passed as typed.
                oDbMove.InitializeIbmDb2(m_strServerName, m_strDatabaseName, Me.m_strUserID, Me.txtPassword.Text)
                Using oDataArchitecture As New frmDataArchitecture
                    Dim bSqlAuthentication As Boolean = True
                    If oDorvolinConfig.StatsIsDBMSSqlServer Then
                        If Not oDorvolinConfig.StatsSqlAuthentication Then
                            bSqlAuthentication = False
                        End If
                    End If
                    oDataArchitecture.ChangeAuthentication(bSqlAuthentication, Nothing, Nothing)
                    ' Use the existing database for the move.
                    oDataArchitecture.DoStatsMove(True, oDbMove, eStatsMoveOption, bDeleteOldStatsData, bUseSameDB)
                End Using
                ' Now no longer have an existing database, so another install is a database install
                m_oDorvolinConfig.StatsIsCreatedDatabase = False
            End Using
            Return True
        End If
        Return False
    End Function


End Class

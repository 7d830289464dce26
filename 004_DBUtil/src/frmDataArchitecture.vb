' Runs either a database move or a statistics-data move inside a modal progress dialog, and
' reports the outcome to the caller through exceptions. A caller sets the needed state through
' DoMove or DoStatsMove, which then block in ShowDialog. OnShown starts PerformMove or
' PerformStatsMove on the UI thread, and the long loops call Application.DoEvents so the Cancel
' button and the message box stay live. Progress and warnings go through AddMessage into txtMsg,
' and RemoveLastMessage rewrites the last percentage line in place. The Cancel button's
' DialogResult tracks the state of the run (None while working, then OK, Cancel or Abort), and
' FormClosing copies it to the form so the caller can turn Cancel into OperationCanceledException
' and Abort into the stored DatabaseMoveException.
Option Strict Off
Option Explicit On

Imports Galtarix.IObroVia
Imports Galtarix.RENLETEC.Error
Imports System.Collections.Generic
Imports Microsoft.SqlServer.Management.Smo
Imports System.IO
Imports System.Reflection

''' <summary>
''' Declared Friend, so only code in the same assembly can create and show this dialog.
''' </summary>
Friend Class frmDataArchitecture
	Inherits System.Windows.Forms.Form

	#Region "Constant declarations"
	''' <summary>
	''' Upper bound on the txtMsg text kept by AddMessage; once the log grows past this many
	''' characters, older text is dropped from the front.
	''' </summary>
	Private Const MAX_MSG_LENGTH As Integer = 32767
	''' <summary>
	''' Error number treated as a user cancel. It is compared with the low 16 bits of a
	''' COMException's ErrorCode and with Err.Number in the generic catch blocks.
	''' </summary>
	Const mc_nErrUserCanceled As Integer = 122
	#End Region

    ''' <summary>
    ''' Worker for the plain database move. Its Status and Warning events feed the message box, and
    ''' its Cancel property is set when the user cancels.
    ''' </summary>
    Private WithEvents m_oDbMove As New Galtarix.DBCopy.DatabaseMove
	Private m_bSqlAuthentication As Boolean
    Private m_oMoveTransaction As Galtarix.IKdoLib.KdoMoveTransaction
	''' <summary>
	''' Set by a first Cancel click, by FormClosing or by OnShown's catch blocks. The statistics
	''' copy loops poll it, and the Status handler passes it back to m_oDbMove.
	''' </summary>
	Private m_bCancel As Boolean
	''' <summary>
	''' Holds the failure from PerformMove or PerformStatsMove so that DoMove and DoStatsMove can
	''' rethrow it after the dialog closes with Abort.
	''' </summary>
	Private m_oDatabaseMoveException As DatabaseMoveException
	''' <summary>
	''' Chooses which worker OnShown runs; only DoStatsMove sets it to True.
	''' </summary>
	Private m_bMoveStatisticDatabase As Boolean = False
	Private m_bUseSeparateDatabase As Boolean = False
    Private m_oStatsMoveTransaction As Galtarix.IKdoLib.KdoStatsMoveTransaction
	''' <summary>
	''' Selects what a statistics move copies. All copies the whole statistics tables,
	''' CurrentBatches copies only data tied to batches in the batch catalog, and CopyStatsData has
	''' no branch for None, so None copies nothing.
	''' </summary>
	Enum StatsMoveOptions
		All
		CurrentBatches
		None
	End Enum
	Private m_eStatsMoveOptions As StatsMoveOptions
	Private m_bDeleteOldStatsData As Boolean
	''' <summary>
	''' Read only in PerformStatsMoveToSeparateDatabase, where it decides which connection serves as
	''' the batch catalog for a CurrentBatches copy.
	''' </summary>
	Private m_bFromACSystem As Boolean
	''' <summary>
	''' Last text passed to AddMessage, without its trailing line break. RemoveLastMessage relies on
	''' it matching the end of txtMsg.
	''' </summary>
	Private m_strLastMessage As String = ""

    ''' <summary>
    ''' Product tokens in the control texts can only be replaced after InitializeComponent has
    ''' created the controls, hence the order.
    ''' </summary>
    Public Sub New()

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'present product token
        Galtarix.RENLETEC.Forms.DorvolinFormResourceManager.ReplaceProductTokens(Me)
    End Sub

    ''' <summary>
    ''' Stores the transaction, then blocks in ShowDialog while OnShown runs PerformMove. Returning
    ''' normally means the move succeeded and the user closed the dialog with OK. A Cancel result
    ''' becomes OperationCanceledException, and Abort rethrows the DatabaseMoveException that
    ''' OnShown saved.
    ''' </summary>
    Public Sub DoMove(ByRef oMoveTransaction As Galtarix.IKdoLib.KdoMoveTransaction)

		Dim eReturn As System.Windows.Forms.DialogResult

		m_oMoveTransaction = oMoveTransaction
		eReturn = Me.ShowDialog
		If eReturn = System.Windows.Forms.DialogResult.Cancel Then
			Throw New System.OperationCanceledException
		ElseIf eReturn = System.Windows.Forms.DialogResult.Abort Then
			Throw m_oDatabaseMoveException
		End If
	End Sub

	''' <summary>
	''' Every field must be set before ShowDialog, because OnShown reads them as soon as the form
	''' appears. After the dialog closes, the result is mapped to exceptions in the same way as in
	''' DoMove.
	''' </summary>
	Public Sub DoStatsMove(ByVal bUseSeparateDatabase As Boolean, ByVal oStatsMoveTransaction As Galtarix.IKdoLib.KdoStatsMoveTransaction, ByVal eStatsMoveOptions As StatsMoveOptions, ByVal bDeleteOldStatsData As Boolean, ByVal bFromACSystem As Boolean)
	Dim eReturn As System.Windows.Forms.DialogResult

		m_bMoveStatisticDatabase = True
		m_bUseSeparateDatabase = bUseSeparateDatabase
		m_oStatsMoveTransaction = oStatsMoveTransaction
		m_eStatsMoveOptions = eStatsMoveOptions
		m_bDeleteOldStatsData = bDeleteOldStatsData
		m_bFromACSystem = bFromACSystem
		eReturn = Me.ShowDialog
		If eReturn = System.Windows.Forms.DialogResult.Cancel Then
			Throw New System.OperationCanceledException
		ElseIf eReturn = System.Windows.Forms.DialogResult.Abort Then
			Throw m_oDatabaseMoveException
		End If
	End Sub

	''' <summary>
	''' The flag is always stored. The configuration's SQL credentials are written only when
	''' strLoginID is not Nothing, and an empty string still counts as a login and is written.
	''' </summary>
	Public Sub ChangeAuthentication(ByVal bSqlAuthentication As Boolean, ByVal strLoginID As String, ByVal strPassword As String)
		m_bSqlAuthentication = bSqlAuthentication
		If Not strLoginID Is Nothing Then
            'log user into Galtarix database
			Dim oIDorvolinConfig As IDorvolinConfig = GetIDorvolinConfig()

            oIDorvolinConfig.SqlAuthentication = bSqlAuthentication
            oIDorvolinConfig.SqlUserID = strLoginID
            oIDorvolinConfig.SqlPassword = strPassword
		End If
	End Sub

	''' <summary>
	''' Checks the enterprise feature with False as the second argument, whereas the first check in
	''' PerformMove passes True.
	''' </summary>
	Private Function CheckEnterpriseLicense() As Boolean

        Dim nFeatureEnterprise As Integer

        nFeatureEnterprise = 15 'Enterprise feature

        Return Utilities.CheckFeatureLicense(nFeatureEnterprise, False)

    End Function
	
	''' <summary>
	''' Lists SQL Server instances through SMO and keeps only the names IsLegalSqlServerName
	''' accepts. The returned list is never Nothing. On any exception it holds the names gathered
	''' before the failure, and only an InvalidCastException shows a warning.
	''' </summary>
	Public Function LoadServers() As System.Collections.Generic.List(Of String)
		Dim oTable As DataTable
		Dim oRow As DataRow
		Dim strServerName As String
		Dim ServerList As List(Of String) = New List(Of String)()
		
		Try
			' Passing False asks SMO for servers across the network, not only for local instances.
			oTable = SmoApplication.EnumAvailableSqlServers(False)
			
			If oTable.Rows.Count > 0 Then
				For Each oRow In oTable.Rows
					strServerName = oRow.Item("Name")

                    If IsLegalSqlServerName(strServerName) Then
                        ServerList.Add(strServerName)
                    End If
                Next oRow
			End If
			oTable.Clear()
		Catch ex As InvalidCastException			

			' Only an invalid cast is reported to the user, and the list returned afterwards may
			' be partial.
			MessageBox.Show(My.Resources.DatabaseNotSupported, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
		Catch ex As Exception

		End Try
		
		Return ServerList
	End Function

	''' <summary>
	''' Rejects empty names, the name in My.Resources.LocalServer and any name ending in one of the
	''' four instance suffixes below. Comparisons are case-insensitive through UCase, so
	''' host\galtarixcapture is rejected too.
	''' </summary>
	Public Function IsLegalSqlServerName(ByVal strServerName As String) As Boolean

		' Each suffix is a backslash plus the upper-cased instance name, so it can match only the
		' instance part of "host\instance", never a bare host name.
		Dim tungstenSharedBaseInstance As String = _
			String.Format("\{0}", "TungstenCap112".ToUpper())

		Dim sharedBaseInstance As String = _
			String.Format("\{0}", "GaltarixCap2008R2".ToUpper())

		Dim legacySharedBaseInstance As String = _
			String.Format("\{0}", "GaltarixCapture".ToUpper())

		Dim sharedBaseInstance2012 As String = _
			String.Format("\{0}", "GaltarixCap2012".ToUpper())

		strServerName = UCase(strServerName)

		' Strings.Right returns the whole string when it is shorter than the suffix, so short
		' names are compared in full. Example: a name made of host "SRV" plus the instance in
		' sharedBaseInstance2012 is upper-cased, its last Len(sharedBaseInstance2012) characters
		' equal that suffix, and the name is rejected. "SRV" alone is shorter than every suffix
		' and passes unless it equals LocalServer.
		Return Not String.IsNullOrEmpty(strServerName) And UCase(strServerName) <> UCase(My.Resources.LocalServer) And _
			UCase(Strings.Right(strServerName, Len(tungstenSharedBaseInstance))) <> tungstenSharedBaseInstance And _
			UCase(Strings.Right(strServerName, Len(sharedBaseInstance))) <> sharedBaseInstance And _
			UCase(Strings.Right(strServerName, Len(legacySharedBaseInstance))) <> legacySharedBaseInstance And _
			UCase(Strings.Right(strServerName, Len(sharedBaseInstance2012))) <> sharedBaseInstance2012
	End Function

	''' <summary>
	''' Does nothing when the option is unchanged. Otherwise it refuses the change with
	''' UnableToChangeDatabaseConfigurationException while any batch exists; the Using block
	''' disposes the client on that throw. The configuration is written only when the batch count is
	''' zero.
	''' </summary>
	Public Sub ChangeBatchStorageOption(ByVal bBatchStorageOptionOldState As Boolean, ByVal bBatchStorageOptionNewState As Boolean)
		If bBatchStorageOptionOldState <> bBatchStorageOptionNewState Then
			Using oClientRtc As New BatchCatDbClientRtc(True)
				If oClientRtc.GetBatchCount > 0 Then
				Throw New UnableToChangeDatabaseConfigurationException 'this was a legitimate error in old TOE
				End If
                Dim oIDorvolinConfig As IDorvolinConfig = GetIDorvolinConfig()
                oIDorvolinConfig.BatchStorageOption = bBatchStorageOptionNewState
			End Using
		End If
	End Sub

	Private Function GetServerName() As String
		' Reads the server from the global g_oBatchCatDBAdmin.
		GetServerName = g_oBatchCatDBAdmin.Server
	End Function

	''' <summary>
	''' While a run is in progress the button's DialogResult is None, so the first click does not
	''' close the form. That click raises the cancel flags and turns the button into OK, and a
	''' second click then closes the dialog with OK. Later clicks skip this block.
	''' </summary>
	Private Sub btnCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCancel.Click
		If btnCancel.DialogResult = System.Windows.Forms.DialogResult.None Then
			m_bCancel = True
			m_oDbMove.Cancel = True
			btnCancel.Text = My.Resources.OK
			btnCancel.DialogResult = System.Windows.Forms.DialogResult.OK
		End If
	End Sub

    ''' <summary>
    ''' Raised by m_oDbMove while it works on the UI thread. DoEvents lets a pending Cancel click
    ''' run first, and returning m_bCancel through bCancel tells the mover to stop.
    ''' </summary>
    Private Sub m_oDbMove_Status(ByVal strMsg As String, ByRef bCancel As Boolean) Handles m_oDbMove.Status
		System.Windows.Forms.Application.DoEvents()
		Call AddMessage(DorvolinResourceManager.ReplaceProductTokens(strMsg))
		bCancel = m_bCancel
	End Sub

	''' <summary>
	''' Warnings carry no cancel flag; they are only added to the log.
	''' </summary>
	Private Sub m_oDbMove_Warning(ByVal strWarning As String) Handles m_oDbMove.Warning
		System.Windows.Forms.Application.DoEvents()
		Call AddMessage(DorvolinResourceManager.ReplaceProductTokens(strWarning))
	End Sub

	''' <summary>
	''' Runs the plain database move synchronously and translates its failures. COM and licensing
	''' errors are logged and rethrown as DatabaseMoveException, a cancel error becomes
	''' OperationCanceledException, and anything else is rethrown as it is. On success the Cancel
	''' button becomes OK so the user can close the dialog.
	''' </summary>
	Private Sub PerformMove()
		Dim bResult As Boolean, nFeature As Integer
		Dim strText As String

		Try
			Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

			' Check the enterprise feature (code 15)
			nFeature = 15
			bResult = Utilities.CheckFeatureLicense(nFeature, True)
			'       If the enterprise feature is not enabled, check for
			'       the version upgrade feature (i.e. ACUpgrade)
			If Not bResult Then
				nFeature = 518
				bResult = Utilities.CheckFeatureLicense(nFeature, False)
			End If

            ' The combined license result is handed to the mover before Move starts. A license
            ' client failure in either check lands in the LicClientException catch.
            m_oDbMove.HasEnterpriseLicense = bResult
			m_oDbMove.Move(m_oMoveTransaction)
			' Reached only when Move returns without an exception. The dialog then stays open
			' until the user clicks OK.
			btnCancel.Text = My.Resources.OK
			btnCancel.DialogResult = System.Windows.Forms.DialogResult.OK

		Catch COMExp As System.Runtime.InteropServices.COMException

			Dim nError As Integer = 1004 'General database error
			Dim strMsg As String
			Dim oMeth As MethodBase
			Dim strName As String, bDisplay As Boolean

			bDisplay = True
			' Example: an ErrorCode of &H80040FAF masks to &H0FAF, which is 4015, so it takes the
			' existing-catalog case.
			Select Case (COMExp.ErrorCode And &HFFFF) 'Strip off facility code
				Case 4015 'Batch Catalog database exists already
					' nError is the number passed to LogError; this is the only case that changes
					' it from 1004.
					nError = 1002
					strMsg = _
						System.String.Format(DorvolinResourceManager.ReplaceProductTokens(My.Resources.BatchCatAlreadyExists), _
						m_oMoveTransaction.Database, m_oMoveTransaction.Server, COMExp.Message, COMExp.ErrorCode)
				Case 4035 'Database has a newer version
					strMsg = System.String.Format(My.Resources.DbVersionError, COMExp.Message, COMExp.ErrorCode)
				Case 4058 'Nothing is 'reported by DbCopy
					strMsg = System.String.Format(My.Resources.DbError, Hex(COMExp.ErrorCode), COMExp.Message)
				Case mc_nErrUserCanceled  'User canceled before the operation completed
					strMsg = COMExp.Message
					' A cancel is still logged and still rethrown as DatabaseMoveException, only
					' without being displayed.
					bDisplay = False
				Case Else
					strMsg = System.String.Format(My.Resources.DbError, Hex(COMExp.ErrorCode), COMExp.Message)
			End Select

			' The logged source name is built from the declaring type and the method, for example
			' "frmDataArchitecture.PerformMove".
			oMeth = System.Reflection.MethodBase.GetCurrentMethod()
			strName = oMeth.DeclaringType.Name & "." & oMeth.Name
			strMsg = DorvolinResourceManager.ReplaceProductTokens(strMsg)
			LogError(nError, strName, Err.Erl, strMsg, bDisplay)
			' The original COMException is kept as InnerException. OnShown stores this exception
			' so DoMove can rethrow it.
			Throw New DatabaseMoveException(strMsg, COMExp)

        Catch e As Galtarix.RENLETEC.ACLicClnt.LicClientException

			Dim oMeth As MethodBase
			Dim strName As String

			oMeth = System.Reflection.MethodBase.GetCurrentMethod()
			strName = oMeth.DeclaringType.Name & "." & oMeth.Name
			' The license exception's own error number and message are logged and displayed.
			LogError(e.Error, strName, Err.Erl, e.Message, True)
			Throw New DatabaseMoveException(e.Message, e)

		Catch e As System.Exception

			Dim bDisplay As Boolean = True
			Dim oMeth As MethodBase
			Dim strName As String

			' The Visual Basic runtime fills Err.Number from the caught exception, so a non-COM
			' error that carries the cancel code is also recognised here.
			If Err.Number = mc_nErrUserCanceled Then 'User canceled before the operation completed

				strText = e.Message
				bDisplay = False
				oMeth = System.Reflection.MethodBase.GetCurrentMethod()
				strName = oMeth.DeclaringType.Name & "." & oMeth.Name
				strText = DorvolinResourceManager.ReplaceProductTokens(strText)
				LogError(mc_nErrUserCanceled, strName, Err.Erl, strText, bDisplay)
				Throw New System.OperationCanceledException(strText, e)
			Else
				' Other exceptions keep their type, so OnShown can still catch an
				' OperationCanceledException or DatabaseMoveException thrown deeper down; any
				' other exception leaves OnShown uncaught.
				Throw
			End If

		Finally
			' Restores the cursor on every path, including the rethrows.
			Me.Cursor = System.Windows.Forms.Cursors.Default
		End Try

	End Sub


	''' <summary>
	''' Appends strMsg plus a line break and keeps only the last MAX_MSG_LENGTH characters. Example:
	''' with 32760 characters already shown and a 10-character message, the result is 32772
	''' characters, so the first 5 are dropped.
	''' </summary>
	Private Sub AddMessage(ByVal strMsg As String)

        txtMsg.Text = Strings.Right(txtMsg.Text + strMsg + vbCrLf, MAX_MSG_LENGTH)
        ' Putting the caret at the end lets ScrollToCaret bring the newest line into view.
        txtMsg.Select(txtMsg.TextLength - 1, 0) 'Move to the end of the text
        txtMsg.ScrollToCaret()
        m_strLastMessage = strMsg
    End Sub

    Private Function GetLastMessage() As String
        GetLastMessage = m_strLastMessage
    End Function

    ''' <summary>
    ''' Cuts the last message and its line break off the end of txtMsg. This assumes the text still
    ''' ends with exactly m_strLastMessage plus vbCrLf, as AddMessage leaves it. If AddMessage's
    ''' trimming left the text shorter than that, Substring would throw.
    ''' </summary>
    Private Sub RemoveLastMessage()

        Dim strTmp As String

        If txtMsg.Text.Length > 0 Then
            strTmp = txtMsg.Text
            ' Example: "A" + vbCrLf + "B 5%" + vbCrLf is 9 characters long and the last message is
            ' "B 5%", so 9 - 4 - 2 = 3 characters remain: "A" and its line break.
            txtMsg.Text = strTmp.Substring(0, strTmp.Length - m_strLastMessage.Length - vbCrLf.Length)
        End If
    End Sub

    ''' <summary>
    ''' Starts the work only after the form is visible, so the progress messages can be seen. On
    ''' success the dialog stays open for the user to close with OK. A cancel sets the form's
    ''' DialogResult to Cancel, which closes the modal dialog at once. A DatabaseMoveException is
    ''' stored and the button's DialogResult becomes Abort, so the messages stay visible until the
    ''' user closes the form.
    ''' </summary>
    Protected Overrides Sub OnShown(ByVal e As EventArgs)

        MyBase.OnShown(e)

        Try
            If m_bMoveStatisticDatabase = True Then
                Call PerformStatsMove()
            Else
                Call PerformMove()
            End If

        Catch eCancel As OperationCanceledException
            m_bCancel = True
            ' The statistics path has no mover to notify, because its loops read m_bCancel
            ' directly.
            If Not m_bMoveStatisticDatabase Then
                m_oDbMove.Cancel = True
            End If
            btnCancel.Text = My.Resources.OK
            btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Catch eDatabaseMove As DatabaseMoveException
            m_oDatabaseMoveException = eDatabaseMove
            m_bCancel = True
            If Not m_bMoveStatisticDatabase Then
                m_oDbMove.Cancel = True
            End If
            btnCancel.Text = My.Resources.OK
            btnCancel.DialogResult = System.Windows.Forms.DialogResult.Abort

        End Try

    End Sub

    ''' <summary>
    ''' Focus goes back to the button whenever the log is entered, so Enter or Space always acts on
    ''' the Cancel/OK button.
    ''' </summary>
    Private Sub txtMsg_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMsg.Enter
        btnCancel.Focus()
    End Sub

    Private Sub txtMsg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMsg.Click
        btnCancel.Focus()
        ' The log box becomes read-only from the first click on.
        txtMsg.ReadOnly = True
    End Sub


    ''' <summary>
    ''' Has the same structure and error translation as PerformMove, with three differences. The
    ''' license result is applied to the statistics transaction only when one was supplied. Start
    ''' and end lines are written to the log. COM errors are also written to the log before they are
    ''' raised.
    ''' </summary>
    Private Sub PerformStatsMove()
        Dim bResult As Boolean, nFeature As Integer
        Dim strText As String

        Try
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

            ' The license checks are skipped entirely when no statistics transaction was supplied.
            If Not m_oStatsMoveTransaction Is Nothing Then
                ' Check the enterprise feature (code 15)
                nFeature = 15
                bResult = Utilities.CheckFeatureLicense(nFeature, True)
                '       If the enterprise feature is not enabled, check for
                '       the version upgrade feature (i.e. ACUpgrade)
                If Not bResult Then
                    nFeature = 518
                    bResult = Utilities.CheckFeatureLicense(nFeature, False)
                End If
                m_oStatsMoveTransaction.HasEnterpriseLicense = bResult
            End If

            Call AddMessage(My.Resources.BeginDatabaseMove)
            ' Lets the start message paint before the synchronous copy ties up the UI thread.
            System.Windows.Forms.Application.DoEvents()
            If m_bUseSeparateDatabase Then
                PerformStatsMoveToSeparateDatabase()
            Else
                Call PerformStatsMoveBackToACSystem()
            End If

            ' Reached only when the copy returns normally.
            Call AddMessage(My.Resources.CompleteDatabaseMove)
            System.Windows.Forms.Application.DoEvents()

        Catch COMExp As System.Runtime.InteropServices.COMException

            Dim nError As Integer = 1004 'General database error
            Dim strMsg As String
            Dim oMeth As MethodBase
            Dim strName As String, bDisplay As Boolean

            bDisplay = True
            Select Case (COMExp.ErrorCode And &HFFFF) 'Strip off facility code
                Case 4015 'Batch Catalog database exists already
                    nError = 1002
                    strMsg = _
                        System.String.Format(DorvolinResourceManager.ReplaceProductTokens(My.Resources.BatchCatAlreadyExists), _
                        m_oStatsMoveTransaction.Database, m_oStatsMoveTransaction.Server, COMExp.Message, COMExp.ErrorCode)
                Case 4035 'Database has a newer version
                    strMsg = System.String.Format(My.Resources.DbVersionError, COMExp.Message, COMExp.ErrorCode)
                Case 4058 'Nothing is 'reported by DbCopy
                    strMsg = System.String.Format(My.Resources.DbError, Hex(COMExp.ErrorCode), COMExp.Message)
                Case mc_nErrUserCanceled  'User canceled before the operation completed
                    strMsg = COMExp.Message
                    bDisplay = False
                Case Else
                    strMsg = System.String.Format(My.Resources.DbError, Hex(COMExp.ErrorCode), COMExp.Message)
            End Select

            oMeth = System.Reflection.MethodBase.GetCurrentMethod()
            strName = oMeth.DeclaringType.Name & "." & oMeth.Name

            strMsg = DorvolinResourceManager.ReplaceProductTokens(strMsg)
            ' Unlike in PerformMove, the formatted message is also shown in the log box before it
            ' is logged.
            AddMessage(strMsg)
            LogError(nError, strName, Err.Erl, strMsg, bDisplay)
            Throw New DatabaseMoveException(strMsg, COMExp)

        Catch e As Galtarix.RENLETEC.ACLicClnt.LicClientException

            Dim oMeth As MethodBase
            Dim strName As String

            oMeth = System.Reflection.MethodBase.GetCurrentMethod()
            strName = oMeth.DeclaringType.Name & "." & oMeth.Name
            LogError(e.Error, strName, Err.Erl, e.Message, True)
            Throw New DatabaseMoveException(e.Message, e)

        Catch e As System.Exception

            Dim bDisplay As Boolean = True
            Dim oMeth As MethodBase
            Dim strName As String

            If Err.Number = mc_nErrUserCanceled Then 'User canceled before the operation completed

                strText = e.Message
                bDisplay = False
                oMeth = System.Reflection.MethodBase.GetCurrentMethod()
                strName = oMeth.DeclaringType.Name & "." & oMeth.Name
                strText = DorvolinResourceManager.ReplaceProductTokens(strText)
                LogError(mc_nErrUserCanceled, strName, Err.Erl, strText, bDisplay)
                Throw New System.OperationCanceledException(strText, e)
            Else
                Throw
            End If

        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Try

    End Sub


    ''' <summary>
    ''' Copies statistics into the database returned by the statistics transaction's Begin, commits,
    ''' and then optionally clears the source statistics. oSrcDB is the statistics source, held
    ''' exclusively for the whole copy. oDstDB is opened only when it has to serve as the batch
    ''' catalog.
    ''' </summary>
    Private Sub PerformStatsMoveToSeparateDatabase()

        Using oDstDB As New KdoDatabaseRtc
            Using oSrcDB As New KdoDatabaseRtc

                Try
                    oSrcDB.OpenStatsExclusive()

                    ' Begin supplies the destination database; the Commit or Rollback below ends
                    ' that same transaction.
                    Dim oDstKdoDatabase As Galtarix.IKdoLib.KdoDatabase = m_oStatsMoveTransaction.Begin()

                    ' With StatsMoveOptions.None neither branch runs, so an empty transaction is
                    ' begun and committed.
                    If m_eStatsMoveOptions = StatsMoveOptions.All Then
                        ' All needs no batch catalog, so Nothing is passed. False skips the
                        ' per-row existence checks in the destination.
                        Call CopyStatsData(oSrcDB, oDstKdoDatabase, m_eStatsMoveOptions, Nothing, False)
                    ElseIf m_eStatsMoveOptions = StatsMoveOptions.CurrentBatches Then
                        If m_bFromACSystem Then
                            'the StatsMove is initiated from the AC system, the user can only choose to move current AC batches data
                            'So In this case all we need to do is to copy the Batches, ModuleLaunches, FormTypes, and AdminData that
                            'is related to the current batches to the separate database
                            Call CopyStatsData(oSrcDB, oDstKdoDatabase, m_eStatsMoveOptions, oSrcDB, False)
                        Else 'the StatsMove is initiated from the RTC
                            'If the StatsMove is initiated from the RTC, the user cannot select to move current AC batches data.
                            'This is for AC 3.1+ RTCs only. When we copy current batch data, we need to get the information from
                            'batch catalog, so in a sense, AC system has to be running and AC system has to be configured to use
                            'Separate Statistic database but the RTC cannot. So the AC system has to be configured to use separate
                            'statistic database right now and the statistic database path/name has to be the same as batch catalog
                            oDstDB.OpenExclusive()
                            Call CopyStatsData(oSrcDB, oDstKdoDatabase, m_eStatsMoveOptions, oDstDB, False)
                        End If
                    End If

                    ' The commit comes before the deletion below, so source statistics are removed
                    ' only after the copy has been committed.
                    m_oStatsMoveTransaction.Commit()
                Catch eOuter As Exception
                    ' The rollback undoes the destination writes. Both connections are closed
                    ' before the error is rethrown, and the Using blocks still dispose them.
                    m_oStatsMoveTransaction.Rollback()
                    If oSrcDB.IsOpen Then
                        oSrcDB.Close()
                    End If
                    If oDstDB.IsOpen Then
                        oDstDB.Close()
                    End If
                    Throw eOuter
                End Try

                ' A failure while deleting is logged without display and swallowed, so the move
                ' still counts as successful.
                If m_bDeleteOldStatsData Then
                    Try
                        Dim oCmd As Galtarix.IKdoLib.KdoCommand = oSrcDB.GetNewCommand("procDeleteAllStats", Galtarix.IKdoLib.CommandType.KDO_CMD_STOREDPROCEDURE)
                        Using New ComDisposer(oCmd)
                            oCmd.Execute(False)
                        End Using
                    Catch e As System.Exception
                        Dim oMeth As System.Reflection.MethodBase
                        Dim strName As String
                        oMeth = System.Reflection.MethodBase.GetCurrentMethod()
                        strName = oMeth.DeclaringType.Name & "." & oMeth.Name
                        LogError(Err.Number, strName, Err.Erl, e.Message, False)
                    End Try
                    oSrcDB.Close()
                Else
                    oSrcDB.Close()
                End If

            End Using
        End Using


        ' Reached only after a successful commit. It turns the button into OK so the dialog can be
        ' closed.
        btnCancel.Text = My.Resources.OK
        btnCancel.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Copies statistics from the statistics database back into the main database inside a local
    ''' transaction on oDstDB. It then sets the configuration to stop using a separate statistics
    ''' database. The source is opened before the destination object is created.
    ''' </summary>
    Private Sub PerformStatsMoveBackToACSystem()

        Using oSrcDB As New KdoDatabaseRtc
            oSrcDB.OpenStatsExclusive()
            Using oDstDB As New KdoDatabaseRtc

                Try
                    oDstDB.OpenExclusive()
                    ' All copied rows share this transaction, so a failure anywhere in
                    ' CopyStatsData leaves the destination unchanged after the rollback.
                    oDstDB.BeginTransaction()
                    If m_eStatsMoveOptions = StatsMoveOptions.All Then
                        ' True makes every insert check the destination first, since rows may
                        ' already be present there.
                        Call CopyStatsData(oSrcDB, oDstDB, m_eStatsMoveOptions, Nothing, True)
                    Else
                        ' For CurrentBatches the destination also serves as the batch catalog; for
                        ' None, CopyStatsData does nothing.
                        Call CopyStatsData(oSrcDB, oDstDB, m_eStatsMoveOptions, oDstDB, True)
                    End If
                    oDstDB.CommitTransaction()
                Catch eOuter As Exception
                    ' Only oDstDB is closed here. oSrcDB is released by its Using block as the
                    ' exception leaves it.
                    oDstDB.RollbackTransaction()
                    oDstDB.Close()
                    Throw eOuter
                End Try

                If m_bDeleteOldStatsData Then
                    Try
                        Dim oCmd As Galtarix.IKdoLib.KdoCommand = oSrcDB.GetNewCommand("procDeleteAllStats", Galtarix.IKdoLib.CommandType.KDO_CMD_STOREDPROCEDURE)
                        Using New ComDisposer(oCmd)
                            oCmd.Execute(False)
                        End Using
                    Catch e As System.Exception
                        Dim oMeth As System.Reflection.MethodBase
                        Dim strName As String
                        oMeth = System.Reflection.MethodBase.GetCurrentMethod()
                        strName = oMeth.DeclaringType.Name & "." & oMeth.Name
                        LogError(Err.Number, strName, Err.Erl, e.Message, False)
                    End Try
                    oSrcDB.Close()
                Else
                    oSrcDB.Close()
                End If

                oDstDB.Close()
            End Using
        End Using
        ' The setting changes only after both databases have been closed without an exception.
        Dim oIDorvolinConfig As IDorvolinConfig = GetIDorvolinConfig()
        oIDorvolinConfig.StatsUseSeparateDB = False
        btnCancel.Text = My.Resources.OK
        btnCancel.DialogResult = DialogResult.OK
    End Sub
    ''' <summary>
    ''' Routes to the copy method for the chosen option; StatsMoveOptions.None copies nothing.
    ''' oBatchCatalog is used only for CurrentBatches.
    ''' </summary>
    Public Sub CopyStatsData(ByVal oSrcDatabase As Galtarix.IKdoLib.KdoDatabase, ByVal oDesDatabase As Galtarix.IKdoLib.KdoDatabase, ByVal eMoveOptions As StatsMoveOptions, ByVal oBatchCatalog As Galtarix.IKdoLib.KdoDatabase, ByVal bCheckDestExist As Boolean)
        If eMoveOptions = StatsMoveOptions.All Then
            Call CopyAllStatsData(oSrcDatabase, oDesDatabase, bCheckDestExist)
        ElseIf eMoveOptions = StatsMoveOptions.CurrentBatches Then
            Call CopyCurrentBatchesStatsData(oSrcDatabase, oDesDatabase, oBatchCatalog, bCheckDestExist)
        End If
    End Sub

    ''' <summary>
    ''' Copies the five statistics tables one after another, row by row through the Kdo recordsets.
    ''' Each table shows a percentage in the log, and the cancel flag is checked after each copied
    ''' row. Column values are matched by name over the destination schema's non-fake fields.
    ''' </summary>
    Public Sub CopyAllStatsData(ByVal oSrcDatabase As Galtarix.IKdoLib.KdoDatabase, ByVal oDesDatabase As Galtarix.IKdoLib.KdoDatabase, ByVal bCheckDestExist As Boolean)

        'Build the list of tables that need to be copied
        Dim oTablesToCopy As New List(Of String)
        oTablesToCopy.Add("StatsBatch")
        oTablesToCopy.Add("StatsBatchModule")
        oTablesToCopy.Add("StatsFormType")
        oTablesToCopy.Add("StatsModuleLaunch")
        oTablesToCopy.Add("StatsAdministrative")

        Dim sTable As String
        Dim nTotalRowCount As Long = 0
        Dim nCopiedRowCount As Long = 0
        Dim nCopiedPct As Integer = 0

        For Each sTable In oTablesToCopy
            ' The row count is the denominator for the percentages. An empty table gives EOF at
            ' once, so the loop that divides by it is never entered.
            Dim oCountRecordset As Galtarix.IKdoLib.KdoRecordset = oSrcDatabase.OpenRecordset("SELECT COUNT(*) FROM " & sTable)
            Using New ComDisposer(oCountRecordset)
                nTotalRowCount = oCountRecordset.FieldValueLong(0)
            End Using
            nCopiedRowCount = 0
            nCopiedPct = 0
            ' Each table starts at "(0%)", so the first new percentage replaces this line.
            Call AddMessage(sTable & " (0%)")
            Dim oPrimaryConstraintFields As New List(Of String)
            ' The primary-key field names come from the destination schema and drive the duplicate
            ' check below.
            Dim oPrimaryKeyConstraint As Galtarix.IKdoLib.DorvolinConstraint = oDesDatabase.Schema.Table(sTable).PrimaryKeyConstraint
            For nIndex As Integer = 0 To oPrimaryKeyConstraint.FieldCount - 1
                oPrimaryConstraintFields.Add(oPrimaryKeyConstraint.Field(nIndex))
            Next

            Dim oSrcRecordset As Galtarix.IKdoLib.KdoRecordset = oSrcDatabase.OpenBufferedTable(sTable)
            Using New ComDisposer(oSrcRecordset)
                If Not oSrcRecordset.EOF Then
                    Dim nRowCount As Integer = 0
                    ' The insert recordset is opened only when the source has rows, so an empty
                    ' table just leaves its "(0%)" line.
                    Dim oDesRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenTableForInsert(sTable)
                    Using New ComDisposer(oDesRecordset)
                        While Not oSrcRecordset.EOF
                            nCopiedRowCount += 1
                            ' "/" gives a Double, which Option Strict Off converts to Integer with
                            ' banker's rounding. For example, 1 of 3 rows gives 33, 1 of 200 gives
                            ' 0 (0.5 rounds to even), and 3 of 200 gives 2 (1.5 rounds to even).
                            Dim nPctComplete As Integer = nCopiedRowCount / nTotalRowCount * 100
                            ' A new log line is written only when the whole-number percentage
                            ' changes, so even a large table produces at most about 101 progress
                            ' lines.
                            If nPctComplete <> nCopiedPct Then
                                nCopiedPct = nPctComplete
                                ' The previous progress line is replaced rather than appended, as
                                ' long as nothing else was logged in between.
                                If GetLastMessage.EndsWith("%)") Then
                                    Call RemoveLastMessage()
                                End If
                                Call AddMessage(sTable & " (" & nCopiedPct.ToString & "%)")
                            End If
                            If bCheckDestExist Then
                                'First check to see if this record already in the database
                                Dim sWhereClause As String
                                sWhereClause = ""
                                For nIndex1 As Integer = 0 To oPrimaryConstraintFields.Count - 1
                                    If nIndex1 = 0 Then
                                        ' Builds "Key1=v1 AND Key2=v2" over every primary-key
                                        ' field, with each value formatted by the destination's
                                        ' FormatValue.
                                        sWhereClause = oPrimaryConstraintFields(nIndex1) & "=" & oDesDatabase.FormatValue(sTable, oPrimaryConstraintFields(nIndex1), oSrcRecordset.FieldValue(oPrimaryConstraintFields(nIndex1)))
                                    Else
                                        sWhereClause = sWhereClause & " AND " & oPrimaryConstraintFields(nIndex1) & "=" & oDesDatabase.FormatValue(sTable, oPrimaryConstraintFields(nIndex1), oSrcRecordset.FieldValue(oPrimaryConstraintFields(nIndex1)))
                                    End If
                                Next
                                Dim oDestRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenRecordset("SELECT COUNT(*) FROM " & sTable & " WHERE " & sWhereClause)
                                Using New ComDisposer(oDestRecordset)
                                    Dim nRowCount1 As Integer = oDestRecordset.FieldValueLong(0)
                                    ' A row already present is skipped: the source advances and
                                    ' the loop restarts. This path bypasses the insert, the insert
                                    ' counter, DoEvents and the cancel check, although the row was
                                    ' already counted for progress above.
                                    If nRowCount1 > 0 Then
                                        oSrcRecordset.MoveNext()
                                        Continue While
                                    End If
                                End Using
                            End If
                            oDesRecordset.AddNew()

                            ' Fields flagged IsFake in the destination schema are not copied.
                            For nIndex As Integer = 0 To oDesDatabase.Schema.Table(sTable).FieldCount - 1
                                If Not oDesDatabase.Schema.Table(sTable).Field(nIndex).IsFake Then
                                    Dim sFieldName As String = oDesDatabase.Schema.Table(sTable).Field(nIndex).Name
                                    oDesRecordset.FieldValue(sFieldName) = oSrcRecordset.FieldValue(sFieldName)
                                End If
                            Next
                            oDesRecordset.Update()
                            ' Only inserted rows are counted, so the reopen below happens after
                            ' every 2000 inserts, not every 2000 source rows.
                            nRowCount += 1
                            'For Jet engine if the table is bigger than 2G, the first batch of 2000 bookmarks may retrun duplicated records. Make sure
                            'it does not happen by closing/opening the destination table for insert after 2000 records are inserted.
                            If nRowCount Mod 2000 = 0 Then
                                oDesRecordset.Close()
                                ' The empty Using releases the closed COM recordset before the
                                ' variable is pointed at a new one.
                                Using New ComDisposer(oDesRecordset)
                                End Using
                                oDesRecordset = oDesDatabase.OpenTableForInsert(sTable)
                            End If
                            oSrcRecordset.MoveNext()
                            ' DoEvents lets a Cancel click set m_bCancel. The exception thrown
                            ' next then unwinds through PerformStatsMove to OnShown.
                            System.Windows.Forms.Application.DoEvents()
                            If m_bCancel Then
                                AddMessage(My.Resources.CancelChangesDlg)
                                Throw New OperationCanceledException
                            End If
                        End While
                        oDesRecordset.Close()
                    End Using

                End If
                oSrcRecordset.Close()
            End Using
        Next

    End Sub

    ''' <summary>
    ''' Copies only the statistics tied to batches listed in the batch catalog. The whole
    ''' StatsModuleLaunch table is copied first, unfiltered. Then, for each ExternalBatchID, the
    ''' method copies its StatsBatch rows, its StatsBatchModule rows and, under each module row,
    ''' that module's StatsFormType rows. Every duplicate check is a COUNT query on one key in the
    ''' destination.
    ''' </summary>
    Public Sub CopyCurrentBatchesStatsData(ByVal oSrcDatabase As Galtarix.IKdoLib.KdoDatabase, ByVal oDesDatabase As Galtarix.IKdoLib.KdoDatabase, ByVal oBatchCatalog As Galtarix.IKdoLib.KdoDatabase, ByVal bCheckDestExist As Boolean)
        'This process will take a couple of steps to copy the current batches statistic data
        '1) Bring ModuleLaunchID from the AC system statistic database to a separate database
        '2) Get the ExternalBatchID from the Batch catalog database
        '3) For each batch that is currently in the AC system batch catalog, need to tranverse 3 tables: StatsBatch, StatsBatchModule and StatsFromType
        'and copy the data over. Note if the bCheckDestExist is true only important in AC 3.1+ rtcs and the destination database
        'contains pre-AC 3.1 and some AC 3.1 rtcs. In this case multiple copies of the data will be going into the AC system and not all of them may
        'exists in the destination database. Taking care of this situation will slow copy process significantly. Keep that in mind

        Dim nPercentCompleted As Integer = -1
        'Copy all Module Launch information from AC system stats database to separate database
        Dim oSrcStatsModuleLaunchTable As Galtarix.IKdoLib.DorvolinTable
        oSrcStatsModuleLaunchTable = oSrcDatabase.Schema.Table("StatsModuleLaunch")
        Dim oSrcModuleLaunchRecordset As Galtarix.IKdoLib.KdoRecordset = oSrcDatabase.OpenBufferedTable("StatsModuleLaunch")
        Using New ComDisposer(oSrcModuleLaunchRecordset)
            If Not oSrcModuleLaunchRecordset.EOF Then
                Dim oDesModuleLaunchRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenTableForInsert("StatsModuleLaunch")
                Dim nRowCount As Integer = 0
                Using New ComDisposer(oDesModuleLaunchRecordset)
                    While Not oSrcModuleLaunchRecordset.EOF
                        Dim bIfExists As Boolean = False
                        If bCheckDestExist Then
                            'First check to see if this record already in the database
                            Dim oDestRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenRecordset("SELECT COUNT(*) FROM StatsModuleLaunch WHERE ModuleLaunchID=N'" & Replace(oSrcModuleLaunchRecordset.FieldValueString("ModuleLaunchID"), "'", "''") & "'")
                            Using New ComDisposer(oDestRecordset)
                                Dim nRowCount1 As Integer = oDestRecordset.FieldValueLong(0)
                                If nRowCount1 > 0 Then
                                    bIfExists = True
                                End If
                                oDestRecordset.Close()
                            End Using
                        End If
                        If bIfExists = False Then
                            oDesModuleLaunchRecordset.AddNew()
                            ' Fields here come from the source schema, unlike in CopyAllStatsData,
                            ' which walks the destination schema.
                            For nIndex As Integer = 0 To oSrcStatsModuleLaunchTable.FieldCount - 1
                                If Not oSrcStatsModuleLaunchTable.Field(nIndex).IsFake Then
                                    Dim sFieldName As String = oSrcStatsModuleLaunchTable.Field(nIndex).Name
                                    oDesModuleLaunchRecordset.FieldValue(sFieldName) = oSrcModuleLaunchRecordset.FieldValue(sFieldName)
                                End If
                            Next
                            oDesModuleLaunchRecordset.Update()
                        End If
                        ' This counter grows for every source row, skipped or not, so the reopen
                        ' happens every 2000 source rows.
                        nRowCount += 1
                        'For Jet engine if the table is bigger than 2G, the first batch of 2000 bookmarks may retrun duplicated records. Make sure
                        'it does not happen by closing/opening the destination table for insert after 2000 records are inserted.
                        If nRowCount Mod 2000 = 0 Then
                            oDesModuleLaunchRecordset.Close()
                            Using New ComDisposer(oDesModuleLaunchRecordset)
                            End Using
                            oDesModuleLaunchRecordset = oDesDatabase.OpenTableForInsert("StatsModuleLaunch")
                        End If
                        oSrcModuleLaunchRecordset.MoveNext()
                        System.Windows.Forms.Application.DoEvents()
                        If m_bCancel Then
                            AddMessage(My.Resources.CancelChangesDlg)
                            Throw New OperationCanceledException
                        End If
                    End While
                    oDesModuleLaunchRecordset.Close()
                End Using
            End If
            oSrcModuleLaunchRecordset.Close()
        End Using
        'Now get the ExternalBatchID list from the batch catalog database
        Dim oSrcRecordset As Galtarix.IKdoLib.KdoRecordset = oBatchCatalog.OpenRecordset("SELECT ExternalBatchID FROM BatchCatalog")
        Using New ComDisposer(oSrcRecordset)
            ' The cursor advances right after the ID is read, so the rest of the iteration works
            ' from lExternalBatchID alone.
            Dim nTotalCount As Integer = oSrcRecordset.RowCount
            For nIndex As Integer = 0 To nTotalCount - 1
                Dim lExternalBatchID As Long = oSrcRecordset.FieldValueLong(0)
                oSrcRecordset.MoveNext()
                ' The percentage is taken before this batch is copied, so it starts at 0 and never
                ' reaches 100. With 4 batches the log shows 0%, 25%, 50% and 75%.
                Dim nCurrentPercentCompleted As Integer = nIndex / nTotalCount * 100
                If nCurrentPercentCompleted <> nPercentCompleted Then
                    'Only display percentage if the number has changed
                    nPercentCompleted = nCurrentPercentCompleted
                    ' Checks for "%" rather than "%)" as in CopyAllStatsData, because these lines
                    ' are bare percentages.
                    If GetLastMessage.EndsWith("%") Then
                        Call RemoveLastMessage()
                    End If
                    Call AddMessage(nPercentCompleted.ToString & "%")
                End If

                'Now get the records out of the statistic database for this batch and copy it to the destination database
                'Start with StatsBatch table
                Dim oSrcStatsBatchTable As Galtarix.IKdoLib.DorvolinTable
                oSrcStatsBatchTable = oSrcDatabase.Schema.Table("StatsBatch")
                ' The ID is a Long, so it is concatenated into the query without quotes.
                Dim oSrcStatsBatchRecordset As Galtarix.IKdoLib.KdoRecordset = oSrcDatabase.OpenRecordset("SELECT * FROM StatsBatch WHERE ExternalBatchID=" & lExternalBatchID)
                Using New ComDisposer(oSrcStatsBatchRecordset)
                    Dim oDesBatchRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenTableForInsert("StatsBatch")
                    Using New ComDisposer(oDesBatchRecordset)
                        While Not oSrcStatsBatchRecordset.EOF
                            Dim bIfExists As Boolean = False
                            ' The check uses ExternalBatchID alone, so once any StatsBatch row for
                            ' this batch exists in the destination, every StatsBatch row for it is
                            ' skipped.
                            If bCheckDestExist Then
                                'First check to see if this record already in the database
                                Dim oDestRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenRecordset("SELECT COUNT(*) FROM StatsBatch WHERE ExternalBatchID=" & lExternalBatchID)
                                Using New ComDisposer(oDestRecordset)
                                    Dim nRowCount1 As Integer = oDestRecordset.FieldValueLong(0)
                                    If nRowCount1 > 0 Then
                                        bIfExists = True
                                    End If
                                    oDestRecordset.Close()
                                End Using
                            End If
                            If bIfExists = False Then
                                oDesBatchRecordset.AddNew()
                                For nIndex1 As Integer = 0 To oSrcStatsBatchTable.FieldCount - 1
                                    If Not oSrcStatsBatchTable.Field(nIndex1).IsFake Then
                                        Dim sFieldName As String = oSrcStatsBatchTable.Field(nIndex1).Name
                                        oDesBatchRecordset.FieldValue(sFieldName) = oSrcStatsBatchRecordset.FieldValue(sFieldName)
                                    End If
                                Next
                                oDesBatchRecordset.Update()
                            End If
                            oSrcStatsBatchRecordset.MoveNext()
                        End While
                        oDesBatchRecordset.Close()
                    End Using
                    oSrcStatsBatchRecordset.Close()
                End Using

                'Now doing StatsBatchModule
                Dim oSrcStatsBatchModuleTable As Galtarix.IKdoLib.DorvolinTable
                oSrcStatsBatchModuleTable = oSrcDatabase.Schema.Table("StatsBatchModule")
                Dim oSrcStatsBatchModuleRecordset As Galtarix.IKdoLib.KdoRecordset = oSrcDatabase.OpenRecordset("SELECT * FROM StatsBatchModule WHERE ExternalBatchID=" & lExternalBatchID)
                Using New ComDisposer(oSrcStatsBatchModuleRecordset)
                    Dim oDesBatchModuleRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenTableForInsert("StatsBatchModule")
                    Using New ComDisposer(oDesBatchModuleRecordset)
                        While Not oSrcStatsBatchModuleRecordset.EOF
                            Dim bIfExists As Boolean = False
                            ' Each module row is checked by its BatchModuleID, with quotes
                            ' doubled.
                            If bCheckDestExist Then
                                'First check to see if this record already in the database
                                Dim oDestRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenRecordset("SELECT COUNT(*) FROM StatsBatchModule WHERE BatchModuleID='" & Replace(oSrcStatsBatchModuleRecordset.FieldValueString("BatchModuleID"), "'", "''") & "'")
                                Using New ComDisposer(oDestRecordset)
                                    Dim nRowCount1 As Integer = oDestRecordset.FieldValueLong(0)
                                    If nRowCount1 > 0 Then
                                        bIfExists = True
                                    End If
                                    oDestRecordset.Close()
                                End Using
                            End If
                            If bIfExists = False Then
                                oDesBatchModuleRecordset.AddNew()
                                For nIndex1 As Integer = 0 To oSrcStatsBatchModuleTable.FieldCount - 1
                                    If Not oSrcStatsBatchModuleTable.Field(nIndex1).IsFake Then
                                        Dim sFieldName As String = oSrcStatsBatchModuleTable.Field(nIndex1).Name
                                        oDesBatchModuleRecordset.FieldValue(sFieldName) = oSrcStatsBatchModuleRecordset.FieldValue(sFieldName)
                                    End If
                                Next
                                oDesBatchModuleRecordset.Update()
                            End If
                            'Now doing StatsFormType
                            Dim oSrcStatsFormTypeTable As Galtarix.IKdoLib.DorvolinTable
                            ' Form-type rows are processed for every module row, including modules
                            ' skipped as already present. Missing form types of an existing module
                            ' are therefore still filled in.
                            oSrcStatsFormTypeTable = oSrcDatabase.Schema.Table("StatsFormType")
                            Dim sBatchModuleID As String = oSrcStatsBatchModuleRecordset.FieldValueString("BatchModuleID")
                            Dim oSrcStatsFormTypeRecordset As Galtarix.IKdoLib.KdoRecordset = oSrcDatabase.OpenRecordset("SELECT * FROM StatsFormType WHERE BatchModuleID='" & Replace(sBatchModuleID, "'", "''") & "'")
                            Using New ComDisposer(oSrcStatsFormTypeRecordset)
                                Dim oDesStatsFormTypeRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenTableForInsert("StatsFormType")
                                Using New ComDisposer(oDesStatsFormTypeRecordset)
                                    While Not oSrcStatsFormTypeRecordset.EOF
                                        ' The flag is reused from the module check, so it must be
                                        ' reset for every form-type row.
                                        bIfExists = False
                                        If bCheckDestExist Then
                                            'First check to see if this record already in the database
                                            Dim oDestFormTypeRecordset As Galtarix.IKdoLib.KdoRecordset = oDesDatabase.OpenRecordset("SELECT COUNT(*) FROM StatsFormType WHERE FormTypeEntryID='" & Replace(oSrcStatsFormTypeRecordset.FieldValueString("FormTypeEntryID"), "'", "''") & "'")
                                            Using New ComDisposer(oDestFormTypeRecordset)
                                                Dim nRowCount1 As Integer = oDestFormTypeRecordset.FieldValueLong(0)
                                                If nRowCount1 > 0 Then
                                                    bIfExists = True
                                                End If
                                                oDestFormTypeRecordset.Close()
                                            End Using
                                        End If
                                        If bIfExists = False Then
                                            oDesStatsFormTypeRecordset.AddNew()
                                            For nIndex1 As Integer = 0 To oSrcStatsFormTypeTable.FieldCount - 1
                                                If Not oSrcStatsFormTypeTable.Field(nIndex1).IsFake Then
                                                    Dim sFieldName As String = oSrcStatsFormTypeTable.Field(nIndex1).Name
                                                    oDesStatsFormTypeRecordset.FieldValue(sFieldName) = oSrcStatsFormTypeRecordset.FieldValue(sFieldName)
                                                End If
                                            Next
                                            oDesStatsFormTypeRecordset.Update()
                                        End If
                                        oSrcStatsFormTypeRecordset.MoveNext()
                                    End While
                                    oDesStatsFormTypeRecordset.Close()
                                End Using
                                oSrcStatsFormTypeRecordset.Close()
                            End Using
                            oSrcStatsBatchModuleRecordset.MoveNext()
                        End While
                        oDesBatchModuleRecordset.Close()
                    End Using
                    oSrcStatsBatchModuleRecordset.Close()
                End Using
                ' Cancellation is checked once per batch, after all of its tables are copied, so
                ' the inserts within one batch are never interrupted.
                System.Windows.Forms.Application.DoEvents()
                If m_bCancel Then
                    AddMessage(My.Resources.CancelChangesDlg)
                    Throw New OperationCanceledException
                End If
            Next
            oSrcRecordset.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Keeps the form's DialogResult in step with the button. None means the form is closing while
    ''' work is still running; this is handled like a first Cancel click, and the close is not
    ''' vetoed. OK and Abort are copied so that ShowDialog returns them to DoMove or DoStatsMove. A
    ''' Cancel set by OnShown is left as it is.
    ''' </summary>
    Private Sub frmDataArchitecture_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        If btnCancel.DialogResult = System.Windows.Forms.DialogResult.None Then 'Canceled due to user clicked close X box
            btnCancel_Click(Nothing, Nothing)

        ElseIf btnCancel.DialogResult = System.Windows.Forms.DialogResult.OK Then

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            ' We need to set this for the RTCR script to work.

        ElseIf btnCancel.DialogResult = System.Windows.Forms.DialogResult.Abort Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        End If

    End Sub

End Class

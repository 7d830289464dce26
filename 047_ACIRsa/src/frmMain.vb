' Runs a Windows Forms window in one of two roles. With a non-zero BatchId it sends a single batch
' on a background thread. Otherwise it sits in the system tray as a scheduler that drives a main
' process and worker child processes. A ServerConnect object does the server work, and an
' ACITaskMgr tracks each task's window handle and ready flag and carries "task,event,value"
' reports between processes over WM_COPYDATA. Incoming reports are copied, reposted to this
' window, parsed in ProcessMessage and applied on the UI thread by UpdateUIEventHandling; a child
' process forwards its updates to the main process instead of showing them. A status-check timer
' starts only once all three tasks report ready, and on each tick it decides whether the connect
' time has come and then asks the workers to upload and download.
Option Strict Off
Option Explicit On

Imports Galtarix.ACIClient
Imports System.Threading
Imports Galtarix.UnattendedModules
Imports Microsoft.Win32


Friend Class frmMain    
    Inherits Form

    '----------------------------------------------------
    'WARNING: This form is referenced by string in
    'clsShellNotify.tlb.  Do not change its name without
    'to help file keys.  The form's contents are also
    'being moved to ACIModule for self-registration.
    '----------------------------------------------------

    ''''''''''''''''''''''''''''''''''''''''''''''''''''
    'New class, 7/11/03
    ''''''''''''''''''''''''''''''''''''''''''''''''''''

    ''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Constants used to access help file
    ''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Const c_lRSAHelpContext As Integer = 156801
    Private Const c_lBatchManagerContext As Integer = 156802

    ''' <summary>
    ''' Tray icon. It is created only in the main process outside single-batch mode, so every use
    ''' checks it for Nothing first.
    ''' </summary>
    Private m_shellNotify As ShellNotify

    ' The connection and poll details
    Private WithEvents m_serverConnect As ServerConnect
    ''' <summary>
    ''' Minute of the previous timer check, kept so that a matching connect minute is acted on only
    ''' once.
    ''' </summary>
    Private m_dtLastFired As Date
    ''' <summary>
    ''' Next connect time computed at the previous check. ConnectIfTime uses it to notice a connect
    ''' slot that fell between two checks.
    ''' </summary>
    Private m_dtLast_NextConnect As Date

    Private m_lBatchID As Integer
    ''' <summary>
    ''' Grows by 60 on each tick until it reaches the server's wait period, then resets to 60 after
    ''' the full tray button set is laid out.
    ''' </summary>
    Private m_lStatusCheckInterval As Integer
    Private m_lAdminSyncInterval As Integer
    ''' <summary>
    ''' Counts ticks between volume syncs; see VolumeSync for the threshold.
    ''' </summary>
    Private m_lVolumeSyncInterval As Integer
    ''' <summary>
    ''' Public so other code can read them. This form only sets them, from the Check Later/Check Now
    ''' buttons and from a user close in single-batch mode.
    ''' </summary>
    Public g_bCheckLater As Boolean
    Public g_bCheckNow As Boolean

    ''' <summary>
    ''' Backing field of SyncTimerNeeded.
    ''' </summary>
    Private m_bSynchTimerNeeded As Boolean

    Dim m_batchId As Integer
    Dim m_windowHandle As Integer
    Dim m_messageNum As Integer

    Private m_oACITaskMgr As ACITaskMgr
    Private m_bInitialized As Boolean = False
    ''' <summary>
    ''' Guards StartSyncTimer so the status timer is started, and given its immediate first tick,
    ''' only once.
    ''' </summary>
    Private m_bTimerStarted As Boolean
    ''' <summary>
    ''' Private message id registered from a fresh GUID, so it is unique to this process. WndProc
    ''' uses it to repost copied WM_COPYDATA payloads to this same window.
    ''' </summary>
    Private WM_PROCESS_COPYDATA As Integer

    Delegate Sub ProcessUpdateUICallback(args As UpdateUIEventArgs)
    Public Delegate Sub UpdateDelegate(ByRef nState As Integer, ByRef oValue As Object)
    ''' <summary>
    ''' Signaled by CancelSendBatchTask when the user picks Check Now or Check Later.
    ''' DoSendBatchTask checks it only after its send has returned.
    ''' </summary>
    Public m_oSendSingleBatchThread As ManualResetEvent
    ''' <summary>
    ''' Set by the send thread once it has seen the cancel request.
    ''' </summary>
    Public m_oThreadIsCanceled As ManualResetEvent
    ''' <summary>
    ''' GUIUpdateEventHandler reuses this delegate to marshal its own call onto the UI thread.
    ''' </summary>
    Public m_oUpdateDelegate As UpdateDelegate = New UpdateDelegate(AddressOf GUIUpdateEventHandler)

    ''' <summary>
    ''' Set in the constructor so other code can reach the single form instance without a reference.
    ''' </summary>
    Public Shared g_oMainForm As frmMain

    ''' <summary>
    ''' Shared flag set once the form has closed.
    ''' </summary>
    Public Shared m_bIsClosed As Boolean

    Public Sub New()
        g_oMainForm = Me
        InitializeComponent()
        ' Registering a message name from a new GUID gives each process its own id, so a foreign
        ' window cannot accidentally send it.
        WM_PROCESS_COPYDATA = RegisterWindowMessage(Guid.NewGuid.ToString("N"))
        m_oACITaskMgr = New ACITaskMgr
        ' Task-manager updates use the same handler as ServerConnect's UpdateUIEvent, so both pass
        ' through OnUpdateUI's thread marshalling.
        AddHandler m_oACITaskMgr.UpdateUIEvent, AddressOf OnUpdateUI
    End Sub

    Public Property BatchId() As Integer
        Get
            Return m_batchId
        End Get

        Set(value As Integer)
            m_batchId = value
        End Set
    End Property

    Public Property WindowHandle() As Integer
        Get
            Return m_windowHandle
        End Get

        Set(value As Integer)
            m_windowHandle = value
        End Set
    End Property

    Public Property MessageNum() As Integer
        Get
            Return m_messageNum
        End Get

        Set(value As Integer)
            m_messageNum = value
        End Set
    End Property

    ''' <summary>
    ''' The exit request goes through the same path as every other update, invoked onto the UI
    ''' thread when it is called from another thread.
    ''' </summary>
    Public Sub TriggerACIRsaExit()
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of UpdateUIEventArgs)(AddressOf UpdateUIEventHandling), New UpdateUIEventArgs(EventTypeEnum.ACIRsaExit, String.Empty))
        Else
            UpdateUIEventHandling(New UpdateUIEventArgs(EventTypeEnum.ACIRsaExit, String.Empty))
        End If
    End Sub

    Public Sub LogErrorMessage(ByVal ex As Exception)
        ' Logs with code 0; only COM errors in LogUnexpectedError carry a numeric code.
        m_serverConnect.LogErrorMessage(0, ex.Message)
    End Sub

    Public Sub LogUnexpectedError(ByVal ex As Exception)
        Dim strError As String

        ' A COM error puts its HRESULT in the text and also logs it as the code. Any other error
        ' logs code 0 and takes its text from the VB Err object.
        If TypeOf ex Is System.Runtime.InteropServices.COMException Then
            strError = My.Resources.UnexpectedErrorIn + ex.Source + ":" + vbCrLf + CStr(CType(ex, System.Runtime.InteropServices.COMException).ErrorCode) + " : " + ex.Message
            m_serverConnect.LogErrorMessage(CType(ex, System.Runtime.InteropServices.COMException).ErrorCode, strError)
        Else
            strError = My.Resources.UnexpectedErrorIn + ex.Source + " : " + Err.Description
            m_serverConnect.LogErrorMessage(0, strError)
        End If
    End Sub

    Private Sub btnCheckLater_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCheckLater.Click
        ' Records the choice and signals the send thread, which reacts only after its send
        ' returns.
        g_bCheckLater = True
        CancelSendBatchTask()
    End Sub

    Private Sub btnCheckNow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCheckNow.Click
        g_bCheckNow = True
        CancelSendBatchTask()
    End Sub

    Private Sub btnCredentials_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnCredentials.Click
        Dim ret As AuthDialogResult

        ' Buttons and the status timer stay off while the modal dialog loops, so a tick cannot
        ' start a transfer meanwhile. Finally turns them back on even if the dialog throws.
        EnableButtons(False)
        EnableStatusCheckTimer(False)

        Try
            ' The dialog is shown again for as long as it answers retry.
            Do
                ret = m_serverConnect.ShowCredentialsDialog(Me.Handle.ToInt32)
            Loop While ret = AuthDialogResult.authDialogRetry
        Finally
            EnableButtons(True)
            EnableStatusCheckTimer(True)
        End Try
    End Sub

    Private Sub btnGetBatchClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnGetBatchClasses.Click
        Try
            m_serverConnect.GetClasses()
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            LogUnexpectedError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False in single-batch mode, so OnLoad skips the sync timer, and True in tray mode.
    ''' </summary>
    Public Function Init() As Boolean
        ' A non-zero BatchId selects single-batch mode. Only the Check Now/Check Later and
        ' interactive help buttons are shown, and both check buttons stay disabled until
        ' GUIUpdateEventHandler receives state 1.
        If BatchId <> 0 Then
            g_bFromCommandLine = True
            lblLastSend.Text = Date.Now.ToString

            lblLastStatus.Text = My.Resources.InProcess

            btnCheckNow.Enabled = False

            btnCheckLater.Visible = True
            btnCheckLater.Enabled = False
            Me.CancelButton = btnCheckLater

            btnCheckNow.Visible = True
            btnCheckNow.Enabled = False

            cmdHelpInteractive.Visible = True
            cmdHelpInteractive.Enabled = True

            btnSend.Visible = False
            btnSend.Enabled = False

            btnDownloadBatches.Visible = False
            btnDownloadBatches.Enabled = False

            btnGetBatchClasses.Visible = False
            btnGetBatchClasses.Enabled = False

            btnCredentials.Visible = False
            btnCredentials.Enabled = False

            btnHide.Visible = False
            btnHide.Enabled = False

            cmdHelpRSA.Visible = False
            cmdHelpRSA.Enabled = False

            SetTip(My.Resources.SendingBatches)

            ' Repaints before the thread starts so the new layout appears at once.
            Me.Refresh()
            ' The events must exist before StartSendBatchTask resets them.
            m_oSendSingleBatchThread = New ManualResetEvent(False)
            m_oThreadIsCanceled = New ManualResetEvent(False)
            StartSendBatchTask()
            Return False
        Else
            g_bFromCommandLine = False

            ' Only the main process gets a tray icon; a child process never shows a window.
            If Not IsChildProcess AndAlso m_shellNotify Is Nothing Then
                m_shellNotify = New ShellNotify(Me.Icon.Handle, Me.Handle, String.Empty)
            End If

            If Not IsChildProcess Then
                MainProcessHandle = Me.Handle
                Dim bSecBstWasRenewed As Boolean = False
                ' An active security boost is reverted around the master task start and reapplied
                ' afterwards. OnLoad applies the boost just before calling Init.
                If Not Utilities.g_oSecurityBoost Is Nothing AndAlso Utilities.g_oSecurityBoost.IsBoostActive Then
                    Utilities.g_oSecurityBoost.Revert()
                    bSecBstWasRenewed = True
                End If
                m_oACITaskMgr.PreInit()
                m_oACITaskMgr.InitMasterTask(m_sAciFileName)
                If bSecBstWasRenewed Then
                    Utilities.g_oSecurityBoost.Boost()
                End If
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Child-process setup, run once from SetVisibleCore. It creates ServerConnect, records this
    ''' window as the handle for this process's task type and starts the slave side of the task
    ''' manager.
    ''' </summary>
    Private Sub InitEx()
        m_serverConnect = New ServerConnect
        If (Not ApplicationState.Instance.Service) And (Not IsChildProcess) Then
            SetStatus(m_serverConnect.GetLastAttemptStatus())
        End If
        m_oACITaskMgr.Handle(TaskType) = Me.Handle
        m_oACITaskMgr.PreInit()
        m_oACITaskMgr.InitSlaveTask()
    End Sub

    Private m_sAciFileName As String
    Private m_bACIRsaExit As Boolean = False

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' ServerConnect is created before Init because the logging helpers and Init's later steps
        ' use it.
        MyBase.OnLoad(e)

        ' Init server connect
        m_serverConnect = New ServerConnect
        ' Get the last attempt status.
        If (Not ApplicationState.Instance.Service) And (Not IsChildProcess) Then
            SetStatus(m_serverConnect.GetLastAttemptStatus())
        End If
        Dim currentProcess As Process
        currentProcess = Process.GetCurrentProcess
        ' Path of this assembly, handed to InitMasterTask in Init.
        m_sAciFileName = GetType(frmMain).Assembly.Location

        Utilities.BoostSecurity()

        ' Matching the 60 that tmrStatusCheck_Tick resets to and adds on each tick.
        m_lStatusCheckInterval = 60 'One minute

        lblLastSend.Text = m_serverConnect.GetLastAttempt

        If g_bFromCommandLine Then
            Me.Text = My.Resources.BatchProcessing
        Else
            Me.Text = My.Resources.Rsa
        End If

        If Init() Then

            Dim isRsaInstalled As Boolean = CheckRSAInstallation()
            ' The timer is wanted in tray mode when the service's registry key is absent, or when
            ' it was already requested. StartSyncTimer still waits for all three tasks to be
            ' ready.
            SyncTimerNeeded = (Not g_bFromCommandLine AndAlso Not isRsaInstalled) Or SyncTimerNeeded

            StartSyncTimer()
        End If
    End Sub

    Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
        MyBase.OnMouseMove(e)

        ' The X coordinate is matched against mouse-message codes. A double-click value shows the
        ' window with fresh status, and a right-button-up value pops the context menu at the
        ' cursor.
        Select Case e.X
            Case WM_LBUTTONDBLCLK
                Me.Show()
                SetStatus(m_serverConnect.GetLastAttemptStatus())

            Case WM_RBUTTONUP
                SetForegroundWindow(Me.Handle)
                mainContextMenuStrip.Show(System.Windows.Forms.Cursor.Position)
        End Select
    End Sub

    Protected Overrides Sub OnFormClosing(e As System.Windows.Forms.FormClosingEventArgs)
        MyBase.OnFormClosing(e)

        Select Case e.CloseReason
            ' A user close never closes the form: the tray window hides, and the single-batch
            ' window only records Check Later.
            Case CloseReason.UserClosing
                If Not g_bFromCommandLine Then
                    Me.Hide()
                Else
                    g_bCheckLater = True
                End If

                e.Cancel = True

            Case Else
                ' For any other close reason the timer stops, the main process starts waiting for
                ' its child tasks, and pending messages are pumped once.
                EnableStatusCheckTimer(False)

                If Not IsChildProcess Then
                    m_oACITaskMgr.AsyncWaitTasksExitOrTerminated()
                End If

                System.Windows.Forms.Application.DoEvents()
        End Select
    End Sub

    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        m_bIsClosed = True

        If Not m_shellNotify Is Nothing Then
            m_shellNotify.Delete()
        End If
    End Sub

    Protected Overrides Sub SetVisibleCore(value As Boolean)
        ' A child process never shows its window but still needs a handle and InitEx. Both are
        ' done once, on the first visibility change, and the base call always receives False in a
        ' child.
        If IsChildProcess AndAlso Not m_bInitialized Then
            m_bInitialized = True
            CreateHandle()
            InitEx()
        End If

        MyBase.SetVisibleCore(If(IsChildProcess, False, value))
    End Sub

    Private Sub btnSend_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnSend.Click
        Try
            ' An admin sync error is logged, and the upload/download request still goes out
            ' afterwards.
            m_serverConnect.SynchronizeAdminIfNeed()
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            LogUnexpectedError(ex)
        End Try

        StartWork()
    End Sub

    Private Sub btnDownloadBatches_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnDownloadBatches.Click
        ' The request goes out only while the downloading task is marked ready.
        If m_oACITaskMgr(ACITaskType.DownloadingProcess) Then
            m_oACITaskMgr.SendToClient(Me.Handle, ACITaskType.DownloadingProcess, EventTypeEnum.ACIRsaStartDownload, "", 1)
        End If
    End Sub

    Private Sub btnHide_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnHide.Click
        Me.Hide()
    End Sub

    Private Sub aboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles aboutToolStripMenuItem.Click
        Using aboutForm As New Galtarix.AscentCapture.UserInterface.AboutBoxForm(156803)
            aboutForm.ShowDialog(Me)
        End Using
    End Sub

    Public Sub SetTip(ByRef strMsg As String)
        Dim strTip As String = My.Resources.Rsa
        ' VB compares Nothing as equal to the empty string, so both leave the tip as the bare
        ' title.
        If strMsg <> Nothing Then
            strTip = strTip & " - " & strMsg
        End If
        If Not m_shellNotify Is Nothing Then
            m_shellNotify.ModifyToolTip(strTip)
        End If
    End Sub

    Private Sub SetIconBusy()
        If Not m_shellNotify Is Nothing Then
            ' The busy icon is a resource; the idle icon is the form's own.
            m_shellNotify.ModifyIcon(My.Resources.DCTray2.Handle)
        End If
    End Sub

    Private Sub SetIconIdle()
        If Not m_shellNotify Is Nothing Then
            m_shellNotify.ModifyIcon(Me.Icon.Handle)
        End If
    End Sub

    ''' <summary>
    ''' Connects at most once per scheduled minute. For example, with the next connect at 10:15, a
    ''' check at 10:15 whose last fired minute was 10:14 connects, and a second check in that same
    ''' minute skips.
    ''' </summary>
    Public Sub ConnectIfTime()
        Dim dtCurrentMinute As Date
        Dim dtNextConnect As Date
        Dim bTimeToConnect As Boolean

        dtCurrentMinute = m_serverConnect.GetTimeMinute(Date.Now)
        LogVariable("dtCurrentMinute", dtCurrentMinute)

        LogVariable("m_dtLastFired", m_dtLastFired)

        dtNextConnect = m_serverConnect.GetNextConnectTime(Date.Now)
        LogVariable("dtNextConnect", dtNextConnect)

        bTimeToConnect = False

        If (dtNextConnect = dtCurrentMinute) Then

            'Check if the time also matches our last fired timer time.
            If dtCurrentMinute = m_dtLastFired Then
                'We've already been here this minute.  Skipping.
                LogMessage("Skip connect since timer already fired this minute")
            Else
                bTimeToConnect = True
                LogMessage("Connect since the time matches (to the minute)")
            End If
        Else
                'The time doesn't match with chronocal ranges.
                'Check if we've missed the last time window when a synchronization
                ' should've happened.
                If m_dtLastFired < m_dtLast_NextConnect And m_dtLast_NextConnect < dtCurrentMinute Then
                    'We should've been connected since the last time+chrono interval passed
                    bTimeToConnect = True
                    LogMessage("Connect since we missed the last interval")
                End If
        End If

        If bTimeToConnect Then
            Try
                m_serverConnect.SynchronizeAdminIfNeed()
            Catch ex As ServerNotSetException
                LogErrorMessage(ex)
            Catch ex As Exception
                LogUnexpectedError(ex)
            End Try

            StartWork()
        Else
            LogMessage("Not time to connect")
        End If

        ' Both values are stored on every call, connect or not, for the next check's comparisons.
        m_dtLastFired = dtCurrentMinute
        m_dtLast_NextConnect = dtNextConnect

    End Sub

    ''' <summary>
    ''' Asks the uploading worker to upload, then, if the batch-class sync returns 0, asks the
    ''' downloading worker to download. Each request is sent only if that task is marked ready.
    ''' </summary>
    Private Sub StartWork()
        Dim hWndTarget As IntPtr
        hWndTarget = Me.Handle

        If m_oACITaskMgr(ACITaskType.UploadingProcess) Then
            m_oACITaskMgr.SendToClient(hWndTarget, ACITaskType.UploadingProcess, EventTypeEnum.ACIRsaStartUpload, "", 1)
        End If

        Dim lRet As Integer = m_serverConnect.SyncBatchClass()
        If (lRet = 0) Then
            If m_oACITaskMgr(ACITaskType.DownloadingProcess) Then
                m_oACITaskMgr.SendToClient(hWndTarget, ACITaskType.DownloadingProcess, EventTypeEnum.ACIRsaStartDownload, "", 1)
            End If
        End If
    End Sub

    Private Sub SetPollTip()
        Dim dtNextConnect As Date
        Dim tsTime As TimeSpan
        Dim strPoll As String

        ' Date.MaxValue from the server means no poll is scheduled.
        dtNextConnect = m_serverConnect.GetTooltipConnectTime()

        tsTime = dtNextConnect - Date.Now

        If dtNextConnect = Date.MaxValue Then
            strPoll = My.Resources.NoPoll
        ElseIf tsTime.TotalMinutes < 60 Then
            ' CInt rounds, so 14.6 minutes shows as 15.
            strPoll = My.Resources.NextPoll & My.Resources.InString & CInt(tsTime.TotalMinutes) & My.Resources.Mins
        ElseIf tsTime.TotalDays < 1 Then
            strPoll = My.Resources.NextPoll + My.Resources.At + dtNextConnect.ToShortTimeString
        Else
            strPoll = My.Resources.NextPoll + My.Resources.At + dtNextConnect.ToShortDateString
        End If

        SetTip(strPoll)
    End Sub

    Private Sub tmrStatusCheck_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrStatusCheck.Tick

        ' Buttons and the timer are off for the whole tick, so ticks cannot overlap.
        EnableButtons(False)
        EnableStatusCheckTimer(False)

        Try
            ' Exiting here still runs Finally, which refreshes the status and re-enables the
            ' timer.
            If Not SyncTimerNeeded Then Exit Sub
            ConnectIfTime()
            VolumeSync()
            ' Ensure that once the wait period has passed we enable the buttons 
            ' after a the ServerConnect task has completed.
            If m_lStatusCheckInterval >= m_serverConnect.StatusCheckWaitPeriod() Then

                Try
                    btnCheckLater.Visible = False
                    btnCheckLater.Enabled = False

                    btnCheckNow.Visible = False
                    btnCheckNow.Enabled = False

                    cmdHelpInteractive.Visible = False
                    cmdHelpInteractive.Enabled = False

                    btnSend.Visible = True
                    btnSend.Enabled = False

                    btnGetBatchClasses.Visible = True
                    btnGetBatchClasses.Enabled = False

                    btnDownloadBatches.Visible = True
                    btnDownloadBatches.Enabled = False

                    btnCredentials.Visible = True
                    btnCredentials.Enabled = False

                    btnHide.Enabled = True

                    cmdHelpRSA.Visible = True
                    cmdHelpRSA.Enabled = True

                    ' Repaints with the buttons shown but disabled, then enables them.
                    Me.Refresh()

                    btnSend.Enabled = True
                    btnGetBatchClasses.Enabled = True
                    btnDownloadBatches.Enabled = True
                    btnCredentials.Enabled = True
                Catch ex As ServerNotSetException
                    LogErrorMessage(ex)
                Catch ex As Exception
                    LogUnexpectedError(ex)
                Finally
                    m_lStatusCheckInterval = 60
                End Try

                ' Second check in the same tick. m_dtLastFired already holds this minute, so it
                ' connects only if the clock has moved to a later minute since the first call.
                ConnectIfTime()
            Else
                m_lStatusCheckInterval += 60
            End If
        Catch ex As Exception
            LogUnexpectedError(ex)
        Finally
            If (Not ApplicationState.Instance.Service) And (Not IsChildProcess) Then
                SetStatus(m_serverConnect.GetLastAttemptStatus())
            End If
            ' Always turns the timer back on, matching the disable at the start.
            EnableStatusCheckTimer(True)
        End Try
    End Sub

    Friend ReadOnly Property ServerConnect() As ServerConnect
        Get
            Return m_serverConnect
        End Get
    End Property

    Private Sub SyncAdmin()
        If m_lAdminSyncInterval < 60 Then
            m_lAdminSyncInterval += 1
            Exit Sub
        End If

        Try
            m_serverConnect.SynchronizeAdminIfNeed()
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            LogUnexpectedError(ex)
        Finally
            m_lAdminSyncInterval = 0
        End Try
    End Sub

    ''' <summary>
    ''' Syncs the volume once every 1441 calls. The counter climbs from 0 to 1440 over 1440 calls,
    ''' the next call syncs, and Finally resets it to 0 even if the sync throws.
    ''' </summary>
    Private Sub VolumeSync()
        If m_lVolumeSyncInterval < 1440 Then
            m_lVolumeSyncInterval += 1
            Exit Sub
        End If

        Try
            m_serverConnect.SynchronizeVolume()
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            LogUnexpectedError(ex)
        Finally
            m_lVolumeSyncInterval = 0
        End Try
    End Sub

    ''' <summary>
    ''' Also switches the cursor and tray icon between busy and idle. Enabling refreshes the poll
    ''' tip only while the sync timer is wanted.
    ''' </summary>
    Private Sub EnableButtons(ByVal bEnabled As Boolean)
        Try
            If bEnabled Then
                Me.Cursor = System.Windows.Forms.Cursors.Default
                SetIconIdle()
                If SyncTimerNeeded Then
                    SetPollTip()
                End If

            Else
                Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
                SetIconBusy()
            End If

            btnSend.Enabled = bEnabled
            btnGetBatchClasses.Enabled = bEnabled
            btnDownloadBatches.Enabled = bEnabled
            btnCredentials.Enabled = bEnabled
        Catch ex As Exception
            LogUnexpectedError(ex)
        End Try
    End Sub

    Private Sub EnableStatusCheckTimer(ByVal bEnabled As Boolean)
        tmrStatusCheck.Enabled = bEnabled
    End Sub

    ''' <summary>
    ''' True when HKLM\SYSTEM\CurrentControlSet\Services holds a key named after the installer's
    ''' service. OpenSubKey gives Nothing for a missing key, which yields False.
    ''' </summary>
    Private Function CheckRSAInstallation() As Boolean
        Dim installer As ProjectInstaller = New ProjectInstaller

        ' service keys begin from SYSTEM 
        Dim serviceKey As String = "SYSTEM" & "\CurrentControlSet\Services\" & installer.ServiceInstaller.ServiceName
        Using rk As RegistryKey = Registry.LocalMachine.OpenSubKey(serviceKey)
            CheckRSAInstallation = Not rk Is Nothing
        End Using
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Begin new threading code, 7/18/03
    '''''''''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub DoSendBatchTask()
        ' Runs on the thread started by StartSendBatchTask. Every error is caught, so the
        ' completion message and the application exit always follow.
        Try
            Me.ServerConnect.SendBatch2(BatchId, True)
        Catch ex As ServerNotSetException
            LogErrorMessage(ex)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, My.Application.Info.Description)
            LogErrorMessage(ex)
        End Try

        Dim msg As clsAscentMsg
        ' Completion goes to the window and message id supplied through WindowHandle and
        ' MessageNum.
        msg = New clsAscentMsg(WindowHandle, MessageNum)
        msg.Post()

        ' A cancel request seen here is acknowledged on m_oThreadIsCanceled.
        If m_oSendSingleBatchThread.WaitOne(0, False) Then
            m_oThreadIsCanceled.Set()
        Else
        End If

        Windows.Forms.Application.Exit()
    End Sub

    Public Sub StartSendBatchTask()
        Dim oThread As Thread
        oThread = New Thread(AddressOf DoSendBatchTask)
        ' Both events are reset before the thread starts so that an earlier signal cannot carry
        ' over.
        m_oSendSingleBatchThread.Reset()
        m_oThreadIsCanceled.Reset()
        oThread.Start()
    End Sub

    Public Sub CancelSendBatchTask()
        m_oSendSingleBatchThread.Set()
        If m_oThreadIsCanceled.WaitOne(0, False) Then
        Else
        End If
    End Sub

    Public Sub GUIUpdateEventHandler(ByRef nState As Integer, ByRef oValue As Object)
        ' Marshals to the UI thread with the same ByRef arguments. State 1 enables the check
        ' buttons, 2 sets the status label, 3 disables them again, and 4 records the send time and
        ' clears the status.
        If (Me.InvokeRequired) Then
            Me.Invoke(m_oUpdateDelegate, nState, oValue)
        Else
            Select Case nState
                Case 1
                    btnCheckNow.Enabled = True
                    AcceptButton = btnCheckNow
                    btnCheckNow.Focus()
                    btnCheckLater.Enabled = True
                    Me.Refresh()
                Case 2
                    lblLastStatus.Text = oValue
                Case 3
                    btnCheckNow.Enabled = False
                    AcceptButton = Nothing
                    btnCheckLater.Enabled = False

                Case 4
                    btnCheckNow.Enabled = False
                    lblLastSend.Text = oValue
                    lblLastStatus.Text = String.Empty
            End Select
        End If
    End Sub

    Private Function GetControlByID(ctrlID As ControlID) As Windows.Forms.Control
        Select Case ctrlID
            Case ControlID.BtnSync : Return btnSend
            Case ControlID.BtnDwnldCls : Return btnGetBatchClasses
            Case ControlID.BtnDwnldBatch : Return btnDownloadBatches
            Case ControlID.BtnCrdtl : Return btnCredentials
            Case ControlID.BtnHide : Return btnHide
            Case ControlID.BtnHelp : Return cmdHelpRSA
            Case ControlID.BtnCheckNow : Return btnCheckNow
            Case ControlID.BtnCheckLater : Return btnCheckLater
        End Select
        ' Any id not listed returns Nothing.
        Return Nothing
    End Function

    Private Sub UpdateCredential()
        Dim ret As AuthDialogResult

        EnableButtons(False)
        EnableStatusCheckTimer(False)

        Try
            Do
                ret = m_serverConnect.ShowCredentialsDialog(Me.Handle.ToInt32)
            Loop While ret = AuthDialogResult.authDialogRetry
        Finally
            EnableButtons(True)
            EnableStatusCheckTimer(True)
        End Try
    End Sub

    ''' <summary>
    ''' Tasks count as fully initialized when all three are ready and half initialized when any one
    ''' is. Full readiness gives an idle icon and cursor; anything less gives a busy icon and wait
    ''' cursor.
    ''' </summary>
    Private Sub UpdateControls()
        Dim bIsFullInited As Boolean
        Dim bIsHalfInited As Boolean
        bIsFullInited = m_oACITaskMgr(ACITaskType.MainProcess) AndAlso m_oACITaskMgr(ACITaskType.DownloadingProcess) AndAlso m_oACITaskMgr(ACITaskType.UploadingProcess)
        bIsHalfInited = m_oACITaskMgr(ACITaskType.MainProcess) OrElse m_oACITaskMgr(ACITaskType.DownloadingProcess) OrElse m_oACITaskMgr(ACITaskType.UploadingProcess)
        If bIsFullInited Then
            SetIconIdle()
            Me.Cursor = System.Windows.Forms.Cursors.Default
        Else
            If SyncTimerNeeded Then
                SetPollTip()
            End If
            SetIconBusy()
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        End If

        ' bIsHalfInited is already true whenever the downloading task is ready, so that task alone
        ' decides.
        btnSend.Enabled = bIsHalfInited AndAlso m_oACITaskMgr(ACITaskType.DownloadingProcess)
        btnGetBatchClasses.Enabled = (m_oACITaskMgr(ACITaskType.MainProcess) AndAlso m_oACITaskMgr(ACITaskType.DownloadingProcess))
        btnDownloadBatches.Enabled = m_oACITaskMgr(ACITaskType.DownloadingProcess) AndAlso m_oACITaskMgr(ACITaskType.MainProcess)
        btnCredentials.Enabled = bIsFullInited
    End Sub

    ''' <summary>
    ''' Any exception from marshalling or handling the update is logged here.
    ''' </summary>
    Protected Sub OnUpdateUI(args As UpdateUIEventArgs) Handles m_serverConnect.UpdateUIEvent
        Try
            If Me.InvokeRequired Then
                Dim cb As ProcessUpdateUICallback = AddressOf UpdateUIEventHandling
                Me.Invoke(cb, args)
            Else
                UpdateUIEventHandling(args)
            End If
        Catch ex As Exception
            ' LogUnexpectedError writes through ServerConnect, so LogMessage is the fallback when
            ' ServerConnect is absent.
            If m_serverConnect IsNot Nothing Then
                LogUnexpectedError(ex)
            Else
                LogMessage(ex.ToString())
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Applies an update on the UI thread. A worker (child process) has no window of its own to
    ''' show: it hands the updates on to the main process, its transfers as its busy state and its
    ''' last attempt. The workers' transfers start here, on the main process's request.
    ''' </summary>
    Private Sub UpdateUIEventHandling(args As UpdateUIEventArgs)
        ' A Nothing value becomes an empty string, so every branch can use strValue.
        Dim strValue As String = If(args.EventValue Is Nothing, String.Empty, args.EventValue.ToString())
        Select Case args.EventType
            Case EventTypeEnum.ACIRsaExit
                m_bACIRsaExit = True
                ' Under Mono, Exit posts the loop's quit to the main form that it closes, where it is lost, and
                ' inside a dialog (the credentials') the dialog's loop takes it: without a main form, an Exit
                ' from the program's own loop ends it.
                My.Application.ApplicationContext.MainForm = Nothing
                System.Windows.Forms.Application.Exit()
                ' The timer keeps calling Exit every 100 ms until the message loop ends.
                Dim oQuit As New System.Windows.Forms.Timer With {.Interval = 100, .Enabled = True}
                AddHandler oQuit.Tick, Sub() System.Windows.Forms.Application.Exit()
            Case EventTypeEnum.ACIRsaStartDownload
                m_serverConnect.DownloadBatch()
            Case EventTypeEnum.ACIRsaStartUpload
                m_serverConnect.UploadBatch()
            Case EventTypeEnum.ACIRsaTransfered
                ' A child reports a transfer to the main process as two messages: its busy flag as
                ' "1" or "0", and its last attempt as ToBinary ticks and status number joined by
                ' "_", for example "5249..._2". ProcessMessage splits them in the same format.
                If IsChildProcess Then
                    Dim dtLast As Date, nStatus As dorvolinLastConnectStatus
                    m_serverConnect.GetLastAttemptStatus(dtLast, nStatus)
                    m_oACITaskMgr.SendToServer(Me.Handle, TaskType, EventTypeEnum.ACIRsaTransferedExt, If(m_serverConnect.IsTranferring, "1", "0"))
                    m_oACITaskMgr.SendToServer(Me.Handle, TaskType, EventTypeEnum.ACIRsaLastAttemptExt, String.Format("{0}_{1}", dtLast.ToBinary(), CInt(nStatus)))
                Else
                    lblLastSend.Text = m_serverConnect.GetLastAttempt()
                End If
            Case Else
                ' A child forwards every other event unchanged. The main process receives it in
                ' ProcessMessage, whose Case Else passes it back into this method.
                If IsChildProcess Then
                    m_oACITaskMgr.SendToServer(Me.Handle, TaskType, args.EventType, strValue)
                    Return
                End If
                Select Case args.EventType
                    Case EventTypeEnum.ShowControl
                        GetControlByID(args.Control).Visible = CBool(args.EventValue)
                    Case EventTypeEnum.EnableControl
                        GetControlByID(args.Control).Enabled = CBool(args.EventValue)
                    Case EventTypeEnum.ControlText
                        GetControlByID(args.Control).Text = strValue
                    Case EventTypeEnum.ACIRsaSetTip
                        SetTip(strValue)
                    Case EventTypeEnum.ACIRsaSetStatus
                        SetStatus(strValue)
                    Case EventTypeEnum.ACIRsaLastStatus
                        lblLastStatus.Text = strValue
                    Case EventTypeEnum.ACIRsaLastSend
                        lblLastSend.Text = strValue
                    Case EventTypeEnum.ACIRsaLastAttempt
                        lblLastSend.Text = m_serverConnect.GetLastAttempt()
                    Case EventTypeEnum.ACIRsaUpdateCredential
                        UpdateCredential()
                    Case EventTypeEnum.ACIRsaLogMessage
                        m_serverConnect.LogErrorMessage(0, strValue)
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Handles a report that came by WM_COPYDATA ("task,event,value"). A worker's ready report
    ''' ("handle_id") records its window and run id, its transfer report marks it busy or ready,
    ''' and its last attempt becomes the main window's. Other reports update the window.
    ''' </summary>
    Public Sub ProcessMessage(strData As String)
        Dim nTask As ACITaskType, nEvent As EventTypeEnum, strValue As String = Nothing
        ' Malformed data is dropped.
        If Not ACITaskMgr.ParseMessage(strData, nTask, nEvent, strValue) Then Return
        Select Case nEvent
            Case EventTypeEnum.ACIRsaReady
                ' The value is "handle_id". For example, "65800_3" records window 65800 and id "3"
                ' and marks the task ready, which may start the sync timer.
                Dim astrParts = strValue.Split("_"c)
                m_oACITaskMgr.Handle(nTask) = New IntPtr(Long.Parse(astrParts(0)))
                m_oACITaskMgr.Id(nTask) = astrParts(1)
                m_oACITaskMgr(nTask) = True
                UpdateControls()
                StartSyncTimer()
            Case EventTypeEnum.ACIRsaTransferedExt
                ' "1" means the worker is transferring, so the task is marked not ready and the
                ' buttons that depend on it are disabled.
                m_oACITaskMgr(nTask) = strValue <> "1"
                UpdateControls()
            Case EventTypeEnum.ACIRsaLastAttemptExt
                Dim astrParts = strValue.Split("_"c)
                ' Parses the ticks_status pair sent by a child's ACIRsaTransfered handling and
                ' makes it this window's last attempt.
                m_serverConnect.SetLastAttemptStatus(Date.FromBinary(Long.Parse(astrParts(0))), CType(CInt(astrParts(1)), dorvolinLastConnectStatus))
                lblLastSend.Text = m_serverConnect.GetLastAttempt()
            Case Else
                UpdateUIEventHandling(New UpdateUIEventArgs(nEvent, strValue))
        End Select
    End Sub

    Private Sub closeToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles closeToolStripMenuItem.Click
        Dim msgResult As MsgBoxResult = MsgBox(My.Resources.CheckOnClose, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, My.Resources.Rsa)
        ' Only a Yes answer exits; the timer is stopped first so no tick runs during shutdown.
        If msgResult = vbYes Then
            EnableStatusCheckTimer(False)
            Me.TriggerACIRsaExit()
        End If
    End Sub

    Private Sub statusToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles statusToolStripMenuItem.Click
        SetStatus(m_serverConnect.GetLastAttemptStatus())
        Me.Show()
    End Sub

    Public Sub SetStatus(status As String)
        txtStatus.Text = status
        ' Make sure no text is selected so user can read 
        ' text from the begining.
        txtStatus.Select(0, 0)
    End Sub

    Protected Overrides Sub OnShown(e As EventArgs)
        MyBase.OnShown(e)
        ' The window is shown once so it is fully created, then hidden to the tray unless this is
        ' a single-batch run.
        Me.Show()

        If Not g_bFromCommandLine Then
            Me.Hide()
        End If
    End Sub

    Private Sub cmdHelpInteractive_Click(sender As Object, e As EventArgs) Handles cmdHelpInteractive.Click
        Help.Show(c_lBatchManagerContext)
    End Sub

    Private Sub cmdHelpRSA_Click(sender As Object, e As EventArgs) Handles cmdHelpRSA.Click
        Help.Show(c_lRSAHelpContext)
    End Sub

    Protected Overrides Sub OnHelpRequested(hevent As HelpEventArgs)
        MyBase.OnHelpRequested(hevent)
        ' Check if F1 has been pressed (and no other modificator keys are there)
        If Not hevent.Handled Then
            ' F1 with no modifier keys in single-batch mode opens the interactive help; every
            ' other case opens the tray window's help.
            If Form.ModifierKeys = Keys.None And g_bFromCommandLine Then
                cmdHelpInteractive.PerformClick()
            Else
                cmdHelpRSA.PerformClick()
            End If
            hevent.Handled = True
        End If
    End Sub

    Public Property SyncTimerNeeded() As Boolean
        Get
            Return m_bSynchTimerNeeded
        End Get
        Set(value As Boolean)
            m_bSynchTimerNeeded = value
        End Set
    End Property

    Private Sub StartSyncTimer()
        ' Starts only once, only when wanted, and only after the main, downloading and uploading
        ' tasks are all ready. OnLoad calls it and so does each ready report, so the last task to
        ' report ready is the one that starts it.
        If Not m_bTimerStarted AndAlso SyncTimerNeeded AndAlso m_oACITaskMgr(ACITaskType.MainProcess) AndAlso m_oACITaskMgr(ACITaskType.DownloadingProcess) AndAlso m_oACITaskMgr(ACITaskType.UploadingProcess) Then
            EnableStatusCheckTimer(True)
            tmrStatusCheck.Start()
            m_bTimerStarted = True
            ' Runs the first check at once instead of waiting a full interval.
            tmrStatusCheck_Tick(tmrStatusCheck, System.EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef msg As Message)
        If msg.Msg = WM_COPYDATA Then
            ' The COPYDATA data is copied and reposted rather than handled inline, so the sending
            ' process's SendMessage can return before the work is done.
            Dim objMsg As Object = System.Runtime.InteropServices.Marshal.PtrToStructure(msg.LParam, GetType(COPYDATASTRUCT))
            Dim copyDataStruct As COPYDATASTRUCT = If(objMsg Is Nothing, New COPYDATASTRUCT, CType(objMsg, COPYDATASTRUCT))

            Dim msgData As String = String.Copy(ACITaskMgr.GetMessageData(copyDataStruct))
            Dim wParm As IntPtr = New IntPtr(msgData.Length)
            ' The copy stays in unmanaged memory until the reposted message is handled, where it
            ' is freed.
            Dim lParm As IntPtr = System.Runtime.InteropServices.Marshal.StringToHGlobalAuto(msgData)
            PostMessage(Me.Handle, WM_PROCESS_COPYDATA, wParm, lParm)
        ElseIf msg.Msg = WM_PROCESS_COPYDATA Then
            ' wParam carries the character count of the copied string.
            Dim data As String = System.Runtime.InteropServices.Marshal.PtrToStringAuto(msg.LParam, msg.WParam.ToInt32)
            ProcessMessage(data)
            System.Runtime.InteropServices.Marshal.FreeHGlobal(msg.LParam)
        ElseIf msg.Msg = WM_CHECK_ACISTATUS Then
            ' A process-error status makes this process exit.
            If (msg.LParam = New IntPtr(ACISTATUS_PROCESSERROR)) Then
                TriggerACIRsaExit()
            Else
                If IsChildProcess Then
                    ' CInt(True) is -1 in VB, so a transferring child answers -1 and an idle one
                    ' 0; the main process always answers 1.
                    msg.Result = New IntPtr(CInt(m_serverConnect.IsTranferring))
                Else
                    msg.Result = New IntPtr(1)
                End If
            End If
        Else
            MyBase.WndProc(msg)
        End If
    End Sub

End Class

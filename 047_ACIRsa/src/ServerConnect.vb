' Drives synchronization between this program and a server through a client object: it sends and
' downloads batches, fetches classes, polls batch status and works out when the next automatic
' connection is due. Public operations go through wrapper methods that turn one COM error code
' into ServerNotSetException and, on InvalidOperationException, may show a credentials dialog once
' and then repeat the client call. Shared state holds the last connect time and outcome, the
' first-failure time that anchors the retry schedule, and a transferring flag that makes the
' download, upload and class-sync entry points return early while one is running. Progress reaches
' the UI through UpdateUIEvent or through the main form's update delegate, and SynchronizeStart is
' called before each synchronization loop and after each caught error.
Imports Galtarix.UnattendedModules
Imports System.Text.RegularExpressions

Friend Class ServerConnect
  Implements IDisposable
  ''' <summary>
  ''' Declared WithEvents so the Status and LogUpdated handlers further down can relay the client's
  ''' progress to the UI.
  ''' </summary>
  Private WithEvents m_oACIClient As Galtarix.ACIClient.Client
  ''' <summary>
  ''' Anchor of the retry schedule in GetNextConnectTime, always truncated to the minute. It is set
  ''' at construction and again only in SyncBatchClass when an error is caught with the throw flag
  ''' on.
  ''' </summary>
  Private m_dtFirstConnectFail As DateTime
  ''' <summary>
  ''' Latest time a retry may still be scheduled. GetNextConnectTime recomputes it on every call.
  ''' </summary>
  Private m_dtFinalRetry As DateTime
  Private m_dtLastConnect As DateTime
  ''' <summary>
  ''' While this holds the never value, GetLastAttempt shows the None text instead of a time.
  ''' </summary>
  Private m_nLastConnectStatus As dorvolinLastConnectStatus
  ''' <summary>
  ''' True only when the registry setting is exactly "1". When set, the synchronization loops
  ''' rethrow the first error instead of recording it and moving on.
  ''' </summary>
  Private m_bThrowOnFirstSynchError As Boolean
  ''' <summary>
  ''' In seconds. The default of 300 holds until GetConnectParams copies the value from the polling
  ''' settings.
  ''' </summary>
  Private m_lStatusCheckInterval As Int32 = 300
  Private m_lInteractiveInterval As Int32 = 10
  ''' <summary>
  ''' One-shot permission for the credentials dialog. Entry points set it,
  ''' GetAuthenticationAfterError clears it before prompting, so an operation prompts at most once.
  ''' DownloadBatch and UploadBatch set it False, which suppresses the prompt.
  ''' </summary>
  Private m_bShowAuthDialogOnAuthError As Boolean
  Private m_bHasAuthError As Boolean
  Private m_nMaxRetry As Int32 = 10
  ''' <summary>
  ''' Set for the length of a transfer. DownloadBatch, UploadBatch and SyncBatchClass return early
  ''' while it is True.
  ''' </summary>
  Private m_bIsTransferring As Boolean
  Public Event UpdateUIEvent As UpdateUIEventHandler(Of UpdateUIEventArgs)
  ''' <summary>
  ''' Date.MinValue means no random start has been chosen yet. GetConnectParams picks one once and
  ''' reuses it afterwards.
  ''' </summary>
  Private m_dtRSAStartTime As DateTime
  Public Sub New()
    Dim strValue As String
    m_oACIClient = New Galtarix.ACIClient.Client
    m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectNever
    ' Until a failure is recorded by SyncBatchClass, retry slots are counted from the minute this
    ' object was created.
    m_dtFirstConnectFail = GetTimeMinute(Date.Now)
    strValue = Galtarix.RENLETEC.Configuration.AscentInfo.GetRegistrySetting("RsaThrowOnFirstSynchError")
    m_bThrowOnFirstSynchError = strValue = "1"
    m_dtRSAStartTime = Date.MinValue
  End Sub
  Public ReadOnly Property StatusCheckWaitPeriod() As Int32
    Get
      Return m_lStatusCheckInterval
    End Get
  End Property

  ''' <summary>
  ''' The synchronization loops call this before they start and again after every error they catch.
  ''' </summary>
  Public Sub SynchronizeStart()
    m_oACIClient.SynchronizeStart()
  End Sub
  ''' <summary>
  ''' Returns True once the batch is sent and a status check returns 0, or when the user (or a
  ''' failed login in ACIClientSendBatch) sets the check-later flag. In between, it repeats a
  ''' per-second countdown shown on the main form, followed by a status check.
  ''' </summary>
  Public Function SendBatch2(ByVal lBatchID As Int32, ByVal bDialogsVisible As Boolean) As Boolean
    Dim bSentCompletely As Boolean
    Dim lInteractiveInterval As Int32
    Dim oClientPolling As Galtarix.ACIClient.clsPollingSettings

    ' Invoke runs the form's update delegate on the form's thread and waits for it. The first
    ' array element is the code 1, 2 or 3, and the second is its argument.
    With frmMain.g_oMainForm
      m_bShowAuthDialogOnAuthError = True
      oClientPolling = ACIClientGetPollingSettings()

      Try
        bSentCompletely = ACIClientSendBatch(lBatchID, bDialogsVisible)
        While Not bSentCompletely
          ' Each status check waits a full interval.
          lInteractiveInterval = oClientPolling.InteractivePollingInterval
          .Invoke(.m_oUpdateDelegate, New Object() {1, 0})
          ' WaitOne(0, False) polls the form's signal without blocking, so a set signal ends the
          ' countdown at once. With an interval of 10, the text shows 10 down to 0: eleven ticks
          ' of about one second each.
          While (lInteractiveInterval >= 0) And Not .m_oSendSingleBatchThread.WaitOne(0, False)
            .Invoke(.m_oUpdateDelegate, New Object() {2, String.Format(My.Resources.StatCheckInSeconds, lInteractiveInterval)})
            lInteractiveInterval -= 1
            ' Check-now clears its flag and jumps straight to the status check. Check-later keeps
            ' its flag so the test below can see it.
            If .g_bCheckNow Or .g_bCheckLater Then
              .g_bCheckNow = False
              Exit While
            Else
              Threading.Thread.Sleep(1000)
            End If
          End While
          ' Check-later ends the loop with bSentCompletely True, so the Finally block records a
          ' success.
          If .g_bCheckLater Then
            bSentCompletely = True
            Exit While
          End If
          .Invoke(.m_oUpdateDelegate, New Object() {3, 0})
          ' Any status other than 0 starts another countdown.
          bSentCompletely = (ACIClientCheckStatus(lBatchID) = 0)
        End While
        SendBatch2 = bSentCompletely
      Finally
        ' The time and outcome are recorded even when an exception escapes. In that case
        ' bSentCompletely is still False and a failure is recorded.
        m_dtLastConnect = Date.Now
        If bSentCompletely Then
          m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectSuccess
        Else
          m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
        End If
        .Invoke(.m_oUpdateDelegate, New Object() {3, GetLastAttempt()})
      End Try
    End With
  End Function
  ''' <summary>
  ''' Checks status with batch ID 0 and returns the client's value. The button-disable events go out
  ''' before the call, and the Finally block resets the last-send and status texts whatever the
  ''' outcome.
  ''' </summary>
  Public Function CheckBatchStatus() As Int32
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastSend, Date.Now.ToString))
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastStatus, My.Resources.InProcess))
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.EnableControl, ControlID.BtnCheckNow, False))
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.EnableControl, ControlID.BtnCheckLater, False))
    Try
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaSetTip, My.Resources.CheckingStatus))
      Return m_oACIClient.CheckStatus(0)
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Finally
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastSend, GetLastAttempt()))
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastStatus, String.Empty))
    End Try
  End Function
  ''' <summary>
  ''' Returns the next regular poll slot, or an earlier retry slot when the last attempt failed,
  ''' retry is enabled and that slot is no later than the final retry time. Example: polls hourly
  ''' from 09:00, first failure 10:00, retry every 5 min, max 20 min, now 10:07. The poll slot is
  ''' 11:00, the retry slot is 10:10 and the final retry is 10:20, so 10:10 is returned.
  ''' </summary>
  Public Function GetNextConnectTime(ByRef dtNow As DateTime) As DateTime
    Dim dtPollStart As DateTime
    Dim dtRetryStart As DateTime
    Dim bPoll As Boolean
    Dim bRetry As Boolean
    Dim dtPollInterval As TimeSpan
    Dim dtRetryInterval As TimeSpan
    Dim dtRetryMax As TimeSpan
    GetConnectParams(dtPollStart, bPoll, dtPollInterval, bRetry, dtRetryInterval, dtRetryMax)
    GetNextConnectTime = GetNextInterval(dtPollStart, bPoll, dtPollInterval, dtNow)
    If (m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail) And bRetry Then
      Globals_Renamed.LogMessage("Failed to connect last time and they want to retry")
      m_dtFinalRetry = GetTimeMinute(m_dtFirstConnectFail + dtRetryMax)
      dtRetryStart = GetNextInterval(m_dtFirstConnectFail, bRetry, dtRetryInterval, dtNow)
      If Date.Compare(dtRetryStart, m_dtFinalRetry) <= 0 Then
        If Date.Compare(GetNextConnectTime, dtRetryStart) > 0 Then
          GetNextConnectTime = dtRetryStart
        End If
      End If
    End If
  End Function
  ''' <summary>
  ''' Drops seconds and fractional seconds. The result is built from parts, so its Kind is
  ''' Unspecified.
  ''' </summary>
  Public Function GetTimeMinute(ByRef dtIn As Date) As DateTime
    GetTimeMinute = New DateTime(dtIn.Year, dtIn.Month, dtIn.Day, dtIn.Hour, dtIn.Minute, 0)
  End Function
  ''' <summary>
  ''' Reads the client's polling settings, which are in seconds. A value of zero or below disables
  ''' polling or retry, but the TimeSpan is still built. Retry max is capped at the poll interval
  ''' and then rounded down to a whole number of retry intervals.
  ''' </summary>
  Private Sub GetConnectParams(ByRef dtPollStart As DateTime, ByRef bPoll As Boolean, ByRef dtPollInterval As TimeSpan, ByRef bRetry As Boolean, ByRef dtRetryInterval As TimeSpan, ByRef dtRetryMax As TimeSpan)
    Dim oPollSet As Galtarix.ACIClient.clsPollingSettings
    oPollSet = m_oACIClient.GetPollingSettings()

    If oPollSet.RSAPollingInterval <= 0 Then
      bPoll = False
    Else
      bPoll = True
    End If
    dtPollInterval = New TimeSpan(0, 0, oPollSet.RSAPollingInterval)
    If oPollSet.RSARetryInterval <= 0 Then
      bRetry = False
    Else
      bRetry = True
    End If
    dtRetryInterval = New TimeSpan(0, 0, oPollSet.RSARetryInterval)
    dtRetryMax = New TimeSpan(0, 0, oPollSet.RSARetryMax)
    If dtRetryMax > dtPollInterval Then
      dtRetryMax = dtPollInterval
    End If
    If bRetry Then
      ' Only runs when bRetry is True, so the Mod divisor is never zero. Example: poll 3600, retry
      ' 600, max 1500 gives 1500 - 300 = 1200 seconds.
      dtRetryMax = New TimeSpan(0, 0, CInt(dtRetryMax.TotalSeconds) - CInt(dtRetryMax.TotalSeconds) Mod CInt(dtRetryInterval.TotalSeconds))
    End If
    m_lStatusCheckInterval = oPollSet.RSAStatusPollingInterval
    m_lInteractiveInterval = oPollSet.InteractivePollingInterval
    ' When no fixed start time is configured, a random start within one poll interval from now is
    ' drawn once and then kept. This spreads connections between instances.
    If oPollSet.StartTimeDisabled Then
      If Date.Compare(m_dtRSAStartTime, Date.MinValue) = 0 Then
        m_dtRSAStartTime = RandomDate(Now, Now.Add(dtPollInterval))
      End If
      dtPollStart = m_dtRSAStartTime
    Else
      dtPollStart = oPollSet.RSAPollingStart
    End If

    Globals_Renamed.LogVariable("dtPollStart", dtPollStart)
    Globals_Renamed.LogVariable("bPoll", bPoll)
    Globals_Renamed.LogVariable("dtPollInterval", dtPollInterval)
    Globals_Renamed.LogVariable("bRetry", bRetry)
    Globals_Renamed.LogVariable("dtRetryInterval", dtRetryInterval)
    Globals_Renamed.LogVariable("dtRetryMax", dtRetryMax)
    Globals_Renamed.LogVariable("StatusCheckInterval", m_lStatusCheckInterval)
    Globals_Renamed.LogVariable("InteractiveInterval", m_lInteractiveInterval)
  End Sub

  ''' <summary>
  ''' Works in whole minutes. A start that is still ahead (or is this minute) is returned as it is.
  ''' A past start with an interval enabled gives the first slot at or after now. A past start
  ''' without one gives Date.MaxValue, meaning never.
  ''' </summary>
  Private Function GetNextInterval(ByVal dtStart As DateTime, ByVal bUseInterval As Boolean, ByVal dtInterval As TimeSpan, ByVal dtNow As DateTime) As DateTime
    Dim dtNextInterval As DateTime
    Dim dtLastInterval As DateTime
    Dim lCount As Int32
    Dim dtStartMin As DateTime
    Dim dtNowMin As DateTime
    Globals_Renamed.LogVariable("dtStart = ", dtStart)
    Globals_Renamed.LogVariable("dtInterval = ", dtInterval)
    Globals_Renamed.LogVariable("dtNow = ", dtNow)

    dtStartMin = GetTimeMinute(dtStart)
    dtNowMin = GetTimeMinute(dtNow)
    If Date.Compare(dtStartMin, dtNowMin) >= 0 Then
      GetNextInterval = dtStartMin
    ElseIf bUseInterval Then
      ' The Double-to-Int32 conversion rounds to nearest, so the slot can land after now. Start
      ' 09:00 with a 60-min interval: at 09:40, 0.67 rounds to 1, giving 10:00, which is returned
      ' directly. At 09:20, 0.33 rounds to 0, giving 09:00, which is already past, so the next
      ' slot, 10:00, is returned.
      lCount = ((dtNowMin - dtStartMin).TotalSeconds / dtInterval.TotalSeconds)
      dtLastInterval = dtStartMin.AddSeconds((dtInterval.TotalSeconds * lCount))
      dtNextInterval = dtLastInterval + dtInterval
      If Date.Compare(dtNowMin, dtLastInterval) > 0 Then
        GetNextInterval = dtNextInterval
      Else
        GetNextInterval = dtLastInterval
      End If
    Else
      GetNextInterval = Date.MaxValue
    End If
    GetNextInterval = GetTimeMinute(GetNextInterval)
  End Function
  ''' <summary>
  ''' Looking one minute ahead skips a slot that falls in the current minute. With hourly slots from
  ''' 10:00 and the time now 10:00:30, this returns 11:00.
  ''' </summary>
  Public Function GetTooltipConnectTime() As DateTime
    GetTooltipConnectTime = GetNextConnectTime(Date.Now.AddMinutes(1))
  End Function
  Public Function GetLastAttempt() As String
    If m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectNever Then
      GetLastAttempt = My.Resources.None
    Else
      ' The date is converted implicitly to a string using the current culture.
      GetLastAttempt = m_dtLastConnect
    End If
  End Function
  Public Sub SetLastAttemptStatus(ByVal dtLastConnect As DateTime, ByVal nStatus As dorvolinLastConnectStatus)
    ' The never value is ignored, so restoring saved state cannot clear a recorded attempt.
    If nStatus <> dorvolinLastConnectStatus.dorvolinLastConnectNever Then
      m_nLastConnectStatus = nStatus
      m_dtLastConnect = dtLastConnect
    End If
  End Sub
  Public Sub GetLastAttemptStatus(ByRef dtLastConnect As DateTime, ByRef nStatus As dorvolinLastConnectStatus)
    dtLastConnect = m_dtLastConnect
    nStatus = m_nLastConnectStatus
  End Sub
  ''' <summary>
  ''' Inserts each line read at the front, so the text comes out in reverse line order with a
  ''' newline after every line. Lines A, B become "B", newline, "A", newline.
  ''' </summary>
  Public Function GetLastAttemptStatus() As String
    Dim nLen As Int32 = 50
    Dim oReader As IO.StringReader
    Dim strMessage As New System.Text.StringBuilder(50)

    With m_oACIClient
      oReader = New IO.StringReader(.ReadStatus(nLen))
      While oReader.Peek <> -1
        Call strMessage.Insert(0, Environment.NewLine)
        Call strMessage.Insert(0, oReader.ReadLine)
      End While
    End With
    Return strMessage.ToString
  End Function
  Public Sub LogErrorMessage(ByRef lNum As Int32, ByRef strMsg As String)
    m_oACIClient.LogMessage(lNum, strMsg)
  End Sub
  Private Sub m_oACIClient_Status(ByRef strMessage As String) Handles m_oACIClient.Status
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaLastStatus, strMessage))
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaSetTip, strMessage))
  End Sub
  Private Sub m_oACIClient_LogUpdated() Handles m_oACIClient.LogUpdated
    ' No UI update is raised when running as a service or as a child process.
    If (Not ApplicationState.Instance.Service) And (Not Globals_Renamed.IsChildProcess) Then
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaSetStatus, GetLastAttemptStatus))
    End If
  End Sub
  ''' <summary>
  ''' The flag and the two Transfered events bracket the call. The flag is not checked here, so this
  ''' does not skip a running transfer, and the Catch rethrows unchanged.
  ''' </summary>
  Public Sub GetClasses()
    Try
      m_bIsTransferring = True
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
      m_bShowAuthDialogOnAuthError = True
      ACIClientGetClasses()
    Catch ex As Exception
      Throw
    Finally
      m_bIsTransferring = False
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
    End Try
  End Sub
  Public Sub SynchronizeAdminIfNeed()
    Try
      m_bIsTransferring = True
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
      m_bShowAuthDialogOnAuthError = True
      ACIClientSynchronizeAdminIfNeeded()
    Catch ex As Exception
      Throw
    Finally
      m_bIsTransferring = False
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
    End Try
  End Sub
  ''' <summary>
  ''' Unlike GetClasses, this does not touch the transferring flag.
  ''' </summary>
  Public Sub SynchronizeVolume()
    m_bShowAuthDialogOnAuthError = True
    ACIClientSynchronizeVolume()
  End Sub

  ' TP 8464: Download single batch to RSA
  Private Sub SynchronizeBatchesAndClasses(bDownloadBatchesOnly As Boolean)
    ' Starting the send and class flags as True when downloading only leaves the loop waiting on
    ' downloads alone. In the loop, a failing step marks itself done, keeps its exception,
    ' restarts with SynchronizeStart, and the last kept exception is rethrown at the end.
    Dim bSendDone As Boolean = bDownloadBatchesOnly
    Dim bClassDone As Boolean = bDownloadBatchesOnly
    Dim bRecvDone As Boolean
    Dim bUpDone As Boolean
    Dim bDownDone As Boolean
    Dim ex As Exception = Nothing

    m_bShowAuthDialogOnAuthError = True
    SynchronizeStart()

    Do
      If Not bDownloadBatchesOnly Then
        ' bUpDone is set only on error, so the send step repeats on every pass until SendBatches
        ' returns True.
        If bUpDone = False Then
          Try
            frmMain.SetTip(My.Resources.SendingBatches)
            bSendDone = ACIClientSendBatches()
          Catch e As Exception
            ' With the throw flag set, the error leaves immediately and
            ' ACIClientChangePrimaryIfNeeded is skipped.
            If m_bThrowOnFirstSynchError Then Throw
            ex = e
            bSendDone = True
            bUpDone = True
            SynchronizeStart()
          End Try
        End If

        If bClassDone = False Then
          Try
            frmMain.SetTip(My.Resources.GettingClasses)
            ACIClientGetClasses()
          Catch e As Exception
            If m_bThrowOnFirstSynchError Then Throw
            ex = e
            SynchronizeStart()
          End Try
          ' Classes are fetched at most once per call, even when the fetch fails.
          bClassDone = True
        End If
      End If

      ' bDownDone is likewise set only on error, so downloading repeats until GetBatches returns
      ' True.
      If bDownDone = False Then
        Try
          frmMain.SetTip(My.Resources.DownloadingBatches)
          bRecvDone = ACIClientGetBatches()
        Catch e As Exception
          If m_bThrowOnFirstSynchError Then Throw
          ex = e
          bRecvDone = True
          bDownDone = True
          SynchronizeStart()
        End Try

        If (Not bDownloadBatchesOnly) Then
          ' This second send runs only when the previous send reported done and no send has
          ' failed.
          If bSendDone = True Then ' set if we are uploading batches
            If bUpDone = False Then
              Try
                frmMain.SetTip(My.Resources.SendingBatches)
                bSendDone = ACIClientSendBatches()
              Catch e As Exception
                If m_bThrowOnFirstSynchError Then Throw
                ex = e
                bSendDone = True
                bUpDone = True
                SynchronizeStart()
              End Try
            End If
          End If
        End If
      End If
    Loop Until (bSendDone And bClassDone And bRecvDone)

    ' Runs even after a step failed; the kept exception is thrown only afterwards.
    ACIClientChangePrimaryIfNeeded()

    If ex IsNot Nothing Then
      Throw ex
    End If
  End Sub

  Public Sub SetCancelInACIClient(ByRef bCancel As Boolean)
    m_oACIClient.InterruptSynchronization = bCancel
  End Sub
  Public Function CheckLicense(ByVal lLicType As Int32) As Boolean
    Return m_oACIClient.CheckFeatureLicense(lLicType)
  End Function
  Friend Function ShowCredentialsDialog(nHwndParent As Integer) As Galtarix.ACIClient.AuthDialogResult
    ' Case-insensitive match: "/s" or "-s" as a whole word, or "silent" at a word end. For
    ' example, "/S" matches and "-sx" does not. A match returns AuthDialogError without showing
    ' any dialog.
    If Regex.IsMatch(Command(), "[/-]s\b|silent\b", RegexOptions.IgnoreCase) Then
      ShowCredentialsDialog = Galtarix.ACIClient.AuthDialogResult.AuthDialogError
    Else
      ShowCredentialsDialog = m_oACIClient.ShowCredentialsDialog(nHwndParent, "")
    End If
  End Function
  ''' <summary>
  ''' Prompts only when permission is still set and either bCheckLastErr is False or the client's
  ''' last HTTP error was unauthorized. Permission is cleared before the prompt, so a second failure
  ''' in the same operation does not prompt again.
  ''' </summary>
  Private Function GetAuthenticationAfterError(Optional bCheckLastErr As Boolean = True) As Boolean
    If m_bShowAuthDialogOnAuthError AndAlso
       ((Not bCheckLastErr) OrElse
        (bCheckLastErr AndAlso m_oACIClient.IsLastHTTPErrorUnauthorized)) Then
      m_bShowAuthDialogOnAuthError = False
      Dim nRes As Galtarix.ACIClient.AuthDialogResult = Galtarix.ACIClient.AuthDialogResult.AuthDialogNewCredentialsNeeded
      ' The dialog repeats while it asks for new credentials. In silent mode it returns an error
      ' at once, which ends the loop.
      While nRes = Galtarix.ACIClient.AuthDialogResult.AuthDialogNewCredentialsNeeded
        nRes = ShowCredentialsDialog(frmMain.g_oMainForm.Handle.ToInt32)
      End While
      ' Returns True only for AuthDialogOK. The wrappers repeat their client call exactly once in
      ' that case and otherwise do not repeat it.
      If nRes = Galtarix.ACIClient.AuthDialogResult.AuthDialogOK Then
        Return True
      End If
    End If
    Return False
  End Function
#Region "ACI Client wrapers"
  ''' <summary>
  ''' Each wrapper follows this pattern: one COM error code becomes ServerNotSetException, and
  ''' InvalidOperationException may trigger a single retry after login. Errors from that retry leave
  ''' the wrapper unconverted.
  ''' </summary>
  Public Function ACIClientGetPollingSettings() As Galtarix.ACIClient.clsPollingSettings
    Try
      Return m_oACIClient.GetPollingSettings
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        Return m_oACIClient.GetPollingSettings
      Else
        Throw
      End If
    End Try
  End Function
  ''' <summary>
  ''' When login is not obtained, this sets check-later on the main form and the function returns
  ''' its default False. SendBatch2 then skips the countdown and exits its loop.
  ''' </summary>
  Public Function ACIClientSendBatch(ByVal lBatchID As Int32, Optional bDialogsVisible As Boolean = True) As Boolean
    Try
      Return m_oACIClient.SendBatch(lBatchID, bDialogsVisible)
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        Return m_oACIClient.SendBatch(lBatchID, bDialogsVisible)
      Else
        frmMain.g_oMainForm.g_bCheckLater = True
      End If
    End Try
  End Function
  Public Function ACIClientCheckStatus(ByVal lBatchID As Int32) As Int32
    Try
      Return m_oACIClient.CheckStatus(lBatchID)
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        Return m_oACIClient.CheckStatus(lBatchID)
      Else
        Throw
      End If
    End Try
  End Function
  ''' <summary>
  ''' Returning True on a failed login ends the send loops in the callers as if sending were
  ''' finished.
  ''' </summary>
  Public Function ACIClientSendBatches() As Boolean
    Try
      Return m_oACIClient.SendBatches(False)
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        Return m_oACIClient.SendBatches(False)
      Else
        'Synch next time
        Return True
      End If
    End Try
  End Function
  ''' <summary>
  ''' The client's return value is passed through unchanged; SyncBatchClass returns it as
  ''' nClassCount.
  ''' </summary>
  Public Function ACIClientGetClasses() As Int32
    Try
      Return m_oACIClient.GetClasses()
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        Return m_oACIClient.GetClasses()
      Else
        Throw
      End If
    End Try
  End Function
  Public Function ACIClientGetBatches() As Boolean
    Try
      Return m_oACIClient.GetBatches()
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        Return m_oACIClient.GetBatches()
      Else
        'Synch next time
        Return True
      End If
    End Try
  End Function
  ''' <summary>
  ''' When login is not obtained, the error is dropped and the method returns normally.
  ''' </summary>
  Public Sub ACIClientSynchronizeVolume()
    Try
      m_oACIClient.SynchronizeVolume()
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        m_oACIClient.SynchronizeVolume()
      End If
    End Try
  End Sub
  ''' <summary>
  ''' As with SynchronizeVolume, a failed login is dropped silently.
  ''' </summary>
  Public Sub ACIClientSynchronizeAdminIfNeeded()
    Try
      m_oACIClient.SynchronizeAdminIfNeeded(True)
    Catch comEx As System.Runtime.InteropServices.COMException
      If comEx.ErrorCode = &H800A132F Then
        Throw New ServerNotSetException(comEx.Message, comEx)
      Else
        Throw
      End If
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        m_oACIClient.SynchronizeAdminIfNeeded(True)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' There is no COM mapping here, so COM errors reach the caller as they are.
  ''' </summary>
  Public Sub ACIClientChangePrimaryIfNeeded()
    Try
      m_oACIClient.ChangeToNewPrimarySite()
    Catch invalOpex As InvalidOperationException
      If GetAuthenticationAfterError() Then
        m_oACIClient.ChangeToNewPrimarySite()
      End If
    End Try
  End Sub
#End Region

#Region " IDisposable Support "
  ' IDisposable
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    ' The client is disposed only on the first call, and only when called through Dispose().
    If Not Me.disposedValue Then
      If disposing Then
        m_oACIClient.Dispose()
      End If
    End If
    Me.disposedValue = True
  End Sub


#Region " IDisposable Support "
  Private disposedValue As Boolean = False        ' To detect redundant calls
  ' This code added by Visual Basic to correctly implement the disposable pattern.
  Public Sub Dispose() Implements IDisposable.Dispose
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Dispose(True)
    ' Tells the runtime no finalizer call is needed for this object.
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#End Region

  ''' <summary>
  ''' While another transfer runs, this only raises the Transfered event so the UI can refresh.
  ''' Otherwise it downloads until GetBatches reports done or fails, then records the outcome.
  ''' </summary>
  Public Sub DownloadBatch()

    If m_bIsTransferring = True Then
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
      Return ' Already running
    End If

    m_bIsTransferring = True
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))

    Dim bDone As Boolean = False
    Dim bErrorOccurred As Boolean = False

    ' With the prompt suppressed, a login failure makes ACIClientGetBatches return True. The loop
    ' then ends with no error recorded, so it counts as a success.
    m_bShowAuthDialogOnAuthError = False
    SynchronizeStart()
    Do
      Try
        frmMain.SetTip(My.Resources.DownloadingBatches)
        bDone = ACIClientGetBatches()
      Catch e As Exception
        ' This branch records a failure and raises the event, but does not rethrow. Execution
        ' still reaches the common ending below, which records the outcome again.
        If m_bThrowOnFirstSynchError Then
          m_bIsTransferring = False
          m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
          m_dtLastConnect = Now
          RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        End If

        bErrorOccurred = True
        bDone = True
        SynchronizeStart()
      End Try
    Loop Until bDone

    ' Runs whether or not an error was caught.
    ACIClientChangePrimaryIfNeeded()
    m_bIsTransferring = False
    m_dtLastConnect = Now
    If bErrorOccurred Then
      m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
    Else
      m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectSuccess
    End If
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))

  End Sub
  ''' <summary>
  ''' Same flow as DownloadBatch, but sending batches instead. A login failure ends the loop through
  ''' ACIClientSendBatches returning True.
  ''' </summary>
  Public Sub UploadBatch()
    If m_bIsTransferring = True Then
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
      Return
    End If

    Dim bDone As Boolean = False
    Dim bErrorOccurred As Boolean = False

    m_bIsTransferring = True
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))

    m_bShowAuthDialogOnAuthError = False
    SynchronizeStart()
    Do
      Try
        frmMain.SetTip(My.Resources.SendingBatches)
        bDone = ACIClientSendBatches()
      Catch e As Exception

        If m_bThrowOnFirstSynchError Then
          m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
          m_dtLastConnect = Now
          m_bIsTransferring = False
          RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        End If

        bErrorOccurred = True
        bDone = True
        SynchronizeStart()
      End Try
    Loop Until bDone

    ACIClientChangePrimaryIfNeeded()
    m_bIsTransferring = False
    m_dtLastConnect = Now
    If bErrorOccurred Then
      m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
    Else
      m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectSuccess
    End If
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
  End Sub
  ''' <summary>
  ''' Makes a single pass: bDone is set True after the Try either way, so the loop body runs once.
  ''' Returns the class count, or 0 when skipped or when the fetch failed. Only this method moves
  ''' the first-failure time, and only with the throw flag set.
  ''' </summary>
  Public Function SyncBatchClass() As Int32
    Dim nClassCount As Int32 = 0

    If m_bIsTransferring = True Then
      'Don't reset connect status and time if already running on thread (autoStart)
      'SynchBatchClass is running manually on the same time so we should skip it
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
      Return nClassCount
    End If
    m_bIsTransferring = True
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))

    Dim bDone As Boolean = False
    Dim bErrorOccurred As Boolean = False

    m_bShowAuthDialogOnAuthError = True
    SynchronizeStart()
    Do
      Try
        frmMain.SetTip(My.Resources.GettingClasses)
        nClassCount = ACIClientGetClasses()

        ' This assignment is overwritten by the outcome recorded after the loop.
        m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectSuccess
      Catch e As Exception
        If m_bThrowOnFirstSynchError Then
          m_bIsTransferring = False
          m_dtLastConnect = Now
          m_dtFirstConnectFail = GetTimeMinute(DateTime.Now)
          m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
          RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))
        End If

        bErrorOccurred = True
        bDone = True
        SynchronizeStart()
      End Try
      bDone = True
    Loop Until bDone

    SyncBatchClass = nClassCount

    ACIClientChangePrimaryIfNeeded()
    m_bIsTransferring = False
    m_dtLastConnect = Now
    If bErrorOccurred Then
      m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectFail
    Else
      m_nLastConnectStatus = dorvolinLastConnectStatus.dorvolinLastConnectSuccess
    End If
    RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaTransfered, Nothing))

  End Function

  Public ReadOnly Property IsTranferring As Boolean
    Get
      Return m_bIsTransferring
    End Get
  End Property


  ''' <summary>
  ''' Picks a random whole-minute offset from oStartDate. With a 60-minute span, the offset is 0 to
  ''' 59, since Next excludes its upper bound. A span of 0 gives an offset of 0.
  ''' </summary>
  Private Function RandomDate(ByVal oStartDate As Date, ByVal oEndDate As Date) As Date
    Dim oSpan As Integer = DateDiff(DateInterval.Minute, oStartDate, oEndDate)
    ' Seeding with the current millisecond allows only 1000 distinct sequences.
    Dim oRandomizer As New Random(Date.Now.Millisecond)
    Dim oMinutesToAdd As Integer = oRandomizer.Next(0, oSpan)
    oStartDate = DateAdd(DateInterval.Minute, oMinutesToAdd, oStartDate)
    Return oStartDate
  End Function

End Class

' Coordinates a main process and two worker processes (downloading and uploading) through a table
' of three task records, named mutexes paired with locked temp files as liveness markers, and
' WM_COPYDATA messages carrying "task,event,payload" text. PreInit gives the running task a fresh
' id and claims the marker named from it. InitMasterTask then launches the workers, and each
' worker's InitSlaveTask reports ready and starts a 5 s timer that raises UpdateUIEvent once the
' main process's marker is gone. On shutdown, AsyncWaitTasksExitOrTerminated tells both workers to
' exit and polls their markers on a background thread.
Imports System.Threading
Imports System.Text
Imports System.Runtime
Imports System.Runtime.InteropServices
Partial Public Class ACITaskMgr
  ''' <summary>
  ''' Shared, so PreInit claims a marker at most once per process, even if several managers exist.
  ''' </summary>
  Private Shared g_oProcessMutex As Mutex = Nothing
  ''' <summary>
  ''' Mono's named mutexes are seen only in their own process: the process also locks a file of the
  ''' mutex's name in the temp folder, which the other processes see.
  ''' </summary>
  Private Shared g_oProcessLock As IO.FileStream = Nothing
  Private m_oACICheckingTimer As System.Timers.Timer
  ''' <summary>
  ''' New fills all three task types, so the indexers below always find these keys.
  ''' </summary>
  Private m_oACITaskList As Dictionary(Of ACITaskType, ACIProcess)
  Const m_nACIStateTimer = 5000
  ''' <summary>
  ''' Used both as the timeout of each SendMessageTimeout attempt and as the pause between liveness
  ''' checks.
  ''' </summary>
  Const m_nMessageTimeout = 1000 '1000 ms
  Public Sub New()
    m_oACITaskList = New Dictionary(Of ACITaskType, ACIProcess)
    m_oACITaskList.Add(ACITaskType.MainProcess, New ACIProcess(ACITaskType.MainProcess))
    m_oACITaskList.Add(ACITaskType.DownloadingProcess, New ACIProcess(ACITaskType.DownloadingProcess))
    m_oACITaskList.Add(ACITaskType.UploadingProcess, New ACIProcess(ACITaskType.UploadingProcess))
  End Sub

  ''' <summary>
  ''' The same name serves the mutex and the temp lock file, so every process must build it this
  ''' way; for example, id "1234" gives "ACIRsa_1234".
  ''' </summary>
  Public Function GetMutexName(sId As String) As String
    Return String.Format("ACIRsa_{0}", sId)
  End Function

  Public Event UpdateUIEvent As UpdateUIEventHandler(Of UpdateUIEventArgs)

  ''' <summary>
  ''' Must run before InitMasterTask or InitSlaveTask, which read the id. In the main process the id
  ''' also becomes MainProcessId, which workers receive and then watch.
  ''' </summary>
  Public Sub PreInit()
    Try
      Id(TaskType) = Guid.NewGuid.ToString
      If Not IsChildProcess Then
        MainProcessId = Id(TaskType)
      End If

      Dim createdNew = False
      Dim mutexName = GetMutexName(Id(TaskType))
      ' Only the first call creates the mutex and lock, so the name claimed comes from that call's
      ' id. Any exception here is caught and ignored.
      If ACITaskMgr.g_oProcessMutex Is Nothing Then
        ACITaskMgr.g_oProcessMutex = New Mutex(True, mutexName, createdNew)
        ACITaskMgr.g_oProcessLock = New IO.FileStream(IO.Path.Combine(IO.Path.GetTempPath(), mutexName), IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
        ' The lock on the first byte is what IsProcessAlive in other processes tests.
        ACITaskMgr.g_oProcessLock.Lock(0, 1)
      End If
    Catch ex As Exception

    End Try
  End Sub

  Public Sub AsyncWaitTasksExitOrTerminated()
    StopACIStatusCheckingTimer()
    ' AndAlso skips the upload worker when the download send returns an error, and the waiting
    ' thread starts only when both sends return 0.
    If SendToClient(Handle(TaskType), ACITaskType.DownloadingProcess, EventTypeEnum.ACIRsaExit, String.Empty, 5) = 0 AndAlso
      SendToClient(Handle(TaskType), ACITaskType.UploadingProcess, EventTypeEnum.ACIRsaExit, String.Empty, 5) = 0 Then
      Dim aObj = New String() {GetMutexName(Id(ACITaskType.DownloadingProcess)), GetMutexName(Id(ACITaskType.UploadingProcess))}
      Dim oWaitingThread = New Thread(AddressOf WaitTasksExitOrTerminated)
      oWaitingThread.Start(aObj)
    End If
  End Sub

  ''' <summary>
  ''' Each pass checks every name and sleeps 1 s after each, repeating while any is alive. With two
  ''' names, a pass takes about 2 s.
  ''' </summary>
  Public Sub WaitTasksExitOrTerminated(oInfo As Object)
    Dim aTasks = CType(oInfo, String())
    Dim bToContinue = True
    While bToContinue
      bToContinue = False
      For Each sTask As String In aTasks
        bToContinue = IsProcessAlive(sTask) Or bToContinue
        Thread.Sleep(m_nMessageTimeout)
      Next
    End While
  End Sub

  Public Sub InitMasterTask(sAciFileName As String)
    m_oACITaskList(ACITaskType.MainProcess).Ready = True
    Dim luprocStartInfo As New ProcessStartInfo
    luprocStartInfo.FileName = sAciFileName
    luprocStartInfo.UseShellExecute = False
    ' The worker's argument carries a "d" or "u" prefix, the main handle and the main id. It is
    ' passed through EncryptDecrypt and ConvertString2HexString before use.
    luprocStartInfo.Arguments = "-task:" + ConvertString2HexString(EncryptDecrypt(String.Format("d{0}_{1}", MainProcessHandle, MainProcessId), True))
    Dim downloadProc As System.Diagnostics.Process = Process.Start(luprocStartInfo)
    ' Disposing frees only this process's handle to the child; the child keeps running.
    downloadProc.Dispose()
    luprocStartInfo.Arguments = "-task:" + ConvertString2HexString(EncryptDecrypt(String.Format("u{0}_{1}", MainProcessHandle, MainProcessId), True))
    Dim uploadProc As System.Diagnostics.Process = Process.Start(luprocStartInfo)
    uploadProc.Dispose()
  End Sub

  Public Sub InitSlaveTask()
    ' The payload is "<handle>_<id>". This is sent with up to 5 tries before the worker starts
    ' watching the main process.
    SendToServer(Handle(TaskType), TaskType, EventTypeEnum.ACIRsaReady, String.Format("{0}_{1}", Handle(TaskType), Id(TaskType).ToString), 5)
    StartACIStatusCheckingTimer()
  End Sub

  Public ReadOnly Property AllTaskReady As Boolean
    Get
      If TaskType = ACITaskType.MainProcess Then
        ' The default indexer reads each record's Ready flag. Outside the main process the result
        ' is always False.
        Return Me(ACITaskType.MainProcess) AndAlso Me(ACITaskType.DownloadingProcess) AndAlso Me(ACITaskType.UploadingProcess)
      Else
        Return False
      End If
    End Get
  End Property

  Public Sub StartACIStatusCheckingTimer()
    ' Stop leaves the timer object in place, so a later call does not start it again.
    If m_oACICheckingTimer Is Nothing Then
      m_oACICheckingTimer = New System.Timers.Timer
      m_oACICheckingTimer.AutoReset = True
      m_oACICheckingTimer.Interval = m_nACIStateTimer
      AddHandler m_oACICheckingTimer.Elapsed, AddressOf OnACIStatusTimerEvent
      m_oACICheckingTimer.Enabled = True
    End If
  End Sub

  ''' <summary>
  ''' A worker ends itself once its main process (the holder of the main run id's mutex) is gone.
  ''' </summary>
  Private Sub OnACIStatusTimerEvent(sender As Object, e As System.Timers.ElapsedEventArgs)
    If Not IsProcessAlive(GetMutexName(MainProcessId)) Then
      ' The timer is stopped first so that later ticks do not repeat the exit. Elapsed runs on a
      ' pool thread, so handlers of UpdateUIEvent are not on the UI thread.
      StopACIStatusCheckingTimer()
      RaiseEvent UpdateUIEvent(New UpdateUIEventArgs(EventTypeEnum.ACIRsaExit, String.Empty))
    End If
  End Sub

  Public Sub StopACIStatusCheckingTimer()
    If m_oACICheckingTimer IsNot Nothing Then
      m_oACICheckingTimer.Stop()
    End If
  End Sub

  ''' <summary>
  ''' Two tests run in turn. A taken mutex name means alive, with no file check. Otherwise a lock
  ''' file that no longer exists means not alive. If the file exists, an IOException when locking
  ''' its first byte means another process holds it (alive). A successful lock means the owner is
  ''' gone, and the file is deleted.
  ''' </summary>
  Public Function IsProcessAlive(sMutexName As String) As Boolean
    Dim bRet As Boolean = True
    Try
      Dim bCreatedNew = False
      ' If the name already exists, another process holds it; a mutex created here is released
      ' at once (under Mono an owned one keeps its name) and closed by Using, and any failure
      ' counts as not alive.
      Using procMutex As New Mutex(True, sMutexName, bCreatedNew)
        bRet = Not bCreatedNew
        If bCreatedNew Then procMutex.ReleaseMutex()
      End Using
      Dim strLock = IO.Path.Combine(IO.Path.GetTempPath(), sMutexName)
      ' The file test covers runtimes where the mutex alone cannot show another process.
      If Not bRet AndAlso IO.File.Exists(strLock) Then
        Using oLock As New IO.FileStream(strLock, IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
          Try
            oLock.Lock(0, 1)
          Catch ex As IO.IOException
            bRet = True
          End Try
        End Using
        ' Deletion happens after Using has closed the stream, which releases the lock just taken.
        If Not bRet Then IO.File.Delete(strLock)
      End If
    Catch ex As Exception
      bRet = False
    End Try
    Return bRet
  End Function
  ''' <summary>
  ''' The text is copied as UTF-8 into unmanaged memory without a terminating zero, so cbData alone
  ''' gives the length. The caller must free lpData; both private Send functions do.
  ''' </summary>
  Public Shared Function GenerateMessageParam(strMsg As String) As COPYDATASTRUCT
    Dim psInmsg As COPYDATASTRUCT = Nothing
    Dim encoding = New UTF8Encoding
    Dim bytes = encoding.GetBytes(strMsg)
    Dim ptr_InMsg As IntPtr = Marshal.AllocHGlobal(bytes.Length)
    Marshal.Copy(bytes, 0, ptr_InMsg, bytes.Length)
    psInmsg.cbData = bytes.Length
    psInmsg.lpData = ptr_InMsg
    Return psInmsg
  End Function

  ''' <summary>
  ''' lParam must be a boxed COPYDATASTRUCT. Exactly cbData bytes are copied and nothing is freed
  ''' here.
  ''' </summary>
  Public Shared Function GetMessageData(lParam As Object) As String
    Dim encoding = New UTF8Encoding
    Dim copyDataS = CType(lParam, COPYDATASTRUCT)
    Dim strBytes = New Byte(copyDataS.cbData - 1) {}
    Marshal.Copy(copyDataS.lpData, strBytes, 0, copyDataS.cbData)
    Return encoding.GetString(strBytes)
  End Function

  ''' <summary>
  ''' The message goes to MainProcessHandle, with hWnd passed as wParam. Do…Loop While always makes
  ''' at least one attempt, even when nRetry is 0. It retries only on ERROR_TIMEOUT, so nRetry 5
  ''' means at most 5 attempts of about 1 s each. The return value is the last Win32 error, where 0
  ''' means success.
  ''' </summary>
  Private Function SendToServer(hWnd As IntPtr, strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
    Dim psInmsg As COPYDATASTRUCT = GenerateMessageParam(strMsg)
    Dim nLastError As Integer
    Dim sResult As UIntPtr = UIntPtr.Zero
    Dim ptr_InMsg As IntPtr = IntPtr.Zero
    ' lParam must point to the structure, so it is marshalled into its own block, and both blocks
    ' are freed after the last attempt.
    ptr_InMsg = Marshal.AllocHGlobal(Marshal.SizeOf(psInmsg))
    Marshal.StructureToPtr(psInmsg, ptr_InMsg, False)
    Do
      SendMessageTimeout(MainProcessHandle, WM_COPYDATA, hWnd, ptr_InMsg, SendMessageTimeoutFlags.SMTO_NORMAL, m_nMessageTimeout, sResult)
      nLastError = Marshal.GetLastWin32Error
      nRetry -= 1
    Loop While nLastError <> 0 AndAlso (nRetry > 0) AndAlso nLastError = ERROR_TIMEOUT
    Marshal.FreeHGlobal(psInmsg.lpData)
    Marshal.FreeHGlobal(ptr_InMsg)
    Return nLastError
  End Function


  ''' <summary>
  ''' The target window is the handle recorded for oTaskType. The last error is cleared before each
  ''' attempt so that an old code is not read. ERROR_INVALID_PARAMETER gets one immediate resend
  ''' within the same attempt.
  ''' </summary>
  Private Function SendToClient(hWnd As IntPtr, oTaskType As ACITaskType, strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
    Dim psInmsg As COPYDATASTRUCT = GenerateMessageParam(strMsg)
    Dim nLastError As Integer
    Dim sResult As UIntPtr = UIntPtr.Zero
    Dim ptr_InMsg As IntPtr = IntPtr.Zero
    ptr_InMsg = Marshal.AllocHGlobal(Marshal.SizeOf(psInmsg))
    Marshal.StructureToPtr(psInmsg, ptr_InMsg, False)
    Do
      SetLastError(0)
      SendMessageTimeout(Handle(oTaskType), WM_COPYDATA, hWnd, ptr_InMsg, SendMessageTimeoutFlags.SMTO_NORMAL, m_nMessageTimeout, sResult)
      nLastError = Marshal.GetLastWin32Error
      If nLastError = ERROR_INVALID_PARAMETER Then
        SendMessageTimeout(Handle(oTaskType), WM_COPYDATA, hWnd, ptr_InMsg, SendMessageTimeoutFlags.SMTO_NORMAL, m_nMessageTimeout, sResult)
        nLastError = Marshal.GetLastWin32Error
      End If
      nRetry -= 1
    Loop While nLastError <> 0 AndAlso (nRetry > 0) AndAlso nLastError = ERROR_TIMEOUT
    Marshal.FreeHGlobal(psInmsg.lpData)
    Marshal.FreeHGlobal(ptr_InMsg)
    Return nLastError
  End Function

  Private Function GenerateStringMsg(taskType As ACITaskType, oCommand As EventTypeEnum, strMsg As String) As String
    ' With a task value of 1, an event value of 4 and the payload "h_id", the result is
    ' "1,4,h_id".
    Return String.Format("{0},{1},{2}", CInt(taskType).ToString, CInt(oCommand).ToString, strMsg)
  End Function

  Public Shared Function ParseMessage(strMsg As String, ByRef nTaskType As ACITaskType, ByRef nEventType As EventTypeEnum, ByRef strVal As String) As Boolean
    Try

      ' The limit of 3 keeps commas inside the payload, so "1,4,a,b" yields strVal "a,b". Too few
      ' parts or a non-number throws, which is caught and returns False.
      Dim parts = strMsg.Split({","c}, 3)
      ' CType from Integer does not check that the value is a defined enum member.
      nTaskType = CType(Integer.Parse(parts(0)), ACITaskType)
      nEventType = CType(Integer.Parse(parts(1)), EventTypeEnum)
      strVal = parts(2)
      Return True
    Catch ex As Exception
      Console.WriteLine(ex.Message)
      Return False
    End Try
  End Function

  Public Function SendToServer(hWnd As IntPtr, procType As ACITaskType, oCommand As EventTypeEnum, strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
    Dim strSend As String = GenerateStringMsg(procType, oCommand, strMsg)
    Return SendToServer(hWnd, strSend, nRetry)

  End Function

  Public Function SendToClient(hWnd As IntPtr, oTaskType As ACITaskType, oCommand As EventTypeEnum, strMsg As String, Optional ByVal nRetry As Integer = 1) As Integer
    ' The message is always tagged as coming from MainProcess; oTaskType only chooses the
    ' destination window.
    Dim strSend As String = GenerateStringMsg(ACITaskType.MainProcess, oCommand, strMsg)
    Return SendToClient(hWnd, oTaskType, strSend, nRetry)
  End Function

  Default Property Ready(oTaskType As ACITaskType) As Boolean
    Get
      Return m_oACITaskList(oTaskType).Ready
    End Get
    Set(value As Boolean)
      m_oACITaskList(oTaskType).Ready = value
    End Set
  End Property

  Property Id(oTaskType As ACITaskType) As String
    Get
      Return m_oACITaskList(oTaskType).Id
    End Get
    Set(value As String)
      m_oACITaskList(oTaskType).Id = value
    End Set
  End Property

  Property Handle(oTaskType As ACITaskType) As IntPtr
    Get
      Return m_oACITaskList(oTaskType).Handle
    End Get
    Set(value As IntPtr)
      m_oACITaskList(oTaskType).Handle = value
    End Set
  End Property

End Class

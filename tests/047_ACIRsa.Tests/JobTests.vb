Imports Galtarix.ACIClient

''' <summary>The agent's jobs, each from the program's start.</summary>
Public Class JobTests
    ''' <summary>
    ''' This runs before every test, because xUnit creates a new instance for each one.
    ''' </summary>
    Public Sub New()
        Prepare()
    End Sub

    <Fact>
    Public Sub SendsOneBatchFromTheCommandLine()
        File.WriteAllText(Path.Combine(Outbox, "7.xml"), "<Batch Id=""7"" />")
        File.WriteAllText(Path.Combine(Outbox, "8.xml"), "<Batch Id=""8"" />")

        ' Reading Handle creates the window, and Using destroys it after the message has arrived.
        Using oCaller As New CallerWindow()
            ' The number comes from a string, so any process asking with the same string gets the
            ' same message number.
            Dim nMessage = RegisterWindowMessage("Batch sent")
            ' /b names the batch, /w the window that gets the report, and /m the message number to
            ' post to it.
            Assert.Equal(0, RunAgent(String.Format("/b:7 /w:{0} /m:{1}", oCaller.Handle, nMessage)))
            ' The test waits up to 10 s for that number among all the messages the window has
            ' received.
            WaitFor(Function() oCaller.Messages.Contains(nMessage), 10)
        End Using

        Assert.Equal("<Batch Id=""7"" />", File.ReadAllText(Path.Combine(CentralData, "Batches", "7.xml")))
        Assert.False(File.Exists(Path.Combine(Outbox, "7.xml")))
        Assert.True(File.Exists(Path.Combine(Outbox, "8.xml")))
    End Sub

    <Fact>
    Public Sub RefusedSendWithoutADialogIsLeftForLater()
        ' Silent (no credentials dialog), with a wrong stored password: the batch stays in the outbox and
        ' the agent ends at once, as with Check later.
        File.WriteAllText(Path.Combine(Outbox, "14.xml"), "<Batch Id=""14"" />")
        ' With a wrong stored password and /s, no dialog can ask for another password.
        SetCredentials("admin", "wrong")
        Try
            Assert.Equal(0, RunAgent("/b:14 /s", 30))
            Assert.True(File.Exists(Path.Combine(Outbox, "14.xml")))
        Finally
            ' Both the credentials and the leftover batch are cleaned up even if an assert fails.
            SetCredentials("admin", Password)
            File.Delete(Path.Combine(Outbox, "14.xml"))
        End Try
    End Sub

    ''' <summary>The window of the program that starts the agent with /b and waits for its message.</summary>
    Private Class CallerWindow
        Inherits System.Windows.Forms.Form
        ''' <summary>
        ''' This list records every message number the window receives, in order.
        ''' </summary>
        Friend ReadOnly Messages As New List(Of Integer)
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            Messages.Add(m.Msg)
            ' Each message is still passed to the Form so that the window behaves normally.
            MyBase.WndProc(m)
        End Sub
    End Class

    <Fact>
    Public Sub RefusesToRunAtTheCentralSite()
        ' The test name has the agent refuse under this configuration, and Finally restores it.
        WriteACConfig("<Cache />")
        Try
            ' The exit code is still 0; the refusal shows only in the error log.
            Assert.Equal(0, RunAgent("/s"))
        Finally
            WriteACConfig("")
        End Try
        ' The tabs on both sides keep 20003 from matching inside a longer field.
        Assert.Contains(vbTab & "20003" & vbTab, File.ReadAllText(Path.Combine(ServerPath, "Logs", "err.txt")))
    End Sub

    <Fact>
    Public Sub InstallsAndUninstallsAnInstanceService()
        Const strKey As String = "SYSTEM\CurrentControlSet\Services\ACIS Remote Synchronization Agent 2"
        Assert.Equal(0, RunAgent("/install -instance:2"))
        Using oKey = Registry.LocalMachine.OpenSubKey(strKey)
            ' The service's ImagePath quotes the executable's path and repeats the instance switch
            ' after /SERVICE.
            Assert.Equal(String.Format("""{0}"" /SERVICE -instance:2", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ACIRsa.exe")), oKey.GetValue("ImagePath"))
        End Using

        Assert.Equal(0, RunAgent("/uninstall -instance:2"))
        ' After /uninstall the whole service key is gone, not just its values.
        Assert.Null(Registry.LocalMachine.OpenSubKey(strKey))
    End Sub

    <Fact>
    Public Sub ServiceStopsWhenTheEnterpriseLicenceIsRefused()
        Assert.Equal(0, RunAgent("/SERVICE"))
        ' Event log entries are read as .log files from every folder under Root\EventLog.
        Dim strLog = Directory.GetFiles(Path.Combine(Root, "EventLog"), "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText)
        Assert.Contains(strLog, Function(s) s.Contains("Source: ACIS Remote Synchronization Agent") AndAlso s.Contains("InstanceID: 7004"))
    End Sub

    <Fact>
    Public Sub ShutdownFileClosesTheTrayProgram()
        Assert.Equal(0, RunAgent("", 60, Sub()
                                             ' After 8 s the shutdown file is written, and the
                                             ' asserted 0 shows that the tray program closed.
                                             Threading.Thread.Sleep(8000)
                                             File.WriteAllText(Path.Combine(LocalPath, "RSAShutD.txt"), "")
                                         End Sub))
    End Sub

    <Fact>
    Public Sub WorkerEndsWhenItsMainProcessIsGone()
        ' The token is a fresh GUID-based string, encrypted and then hex-encoded, so it matches no
        ' running process.
        Dim strToken = ConvertString2HexString(EncryptDecrypt("u1234_" & Guid.NewGuid().ToString(), True))
        Dim oWatch = Stopwatch.StartNew()
        Assert.Equal(0, RunAgent("-task:" & strToken, 30))
        ' At least 4 s must have passed, so the worker waits before ending rather than quitting at
        ' once. RunAgent's 30 s limit bounds the run from above.
        Assert.True(oWatch.Elapsed.TotalSeconds >= 4)
    End Sub

    <Fact>
    Public Sub WorkersReportArrivesAsItWasSent()
        ' The upload worker's busy report, as the main window reads it from WM_COPYDATA's data.
        Dim oData = ACITaskMgr.GenerateMessageParam(String.Format("{0},{1},1", CInt(ACITaskType.UploadingProcess), CInt(EventTypeEnum.ACIRsaTransferedExt)))
        Try
            Dim nTask As ACITaskType, nEvent As EventTypeEnum, strValue As String = Nothing
            ' The test does the full round trip, building the param, reading its data and then
            ' parsing it.
            Assert.True(ACITaskMgr.ParseMessage(ACITaskMgr.GetMessageData(oData), nTask, nEvent, strValue))
            Assert.Equal(EventTypeEnum.ACIRsaTransferedExt, nEvent)
            Assert.Equal("1", strValue)
        Finally
            ' The unmanaged buffer behind lpData is freed even if an assert fails.
            System.Runtime.InteropServices.Marshal.FreeHGlobal(oData.lpData)
        End Try
    End Sub
End Class

''' <summary>The client's rules that the synchronization rests on, against the capture server's stand-in.</summary>
Public Class ClientTests
    Public Sub New()
        Prepare()
    End Sub

    <Fact>
    Public Sub WrongPasswordIsRefusedAsUnauthorized()
        SetCredentials("admin", "wrong")
        Try
            Using oClient As New Client()
                ' GetClasses throws, and the client afterwards reports the last HTTP error as
                ' unauthorized.
                Assert.Throws(Of InvalidOperationException)(Sub() oClient.GetClasses())
                Assert.True(oClient.IsLastHTTPErrorUnauthorized)
            End Using
        Finally
            ' The right password is restored in Finally for the tests that follow.
            SetCredentials("admin", Password)
        End Try
    End Sub

    <Fact>
    Public Sub DownloadsBatchesAndClassesOneAtATime()
        Directory.CreateDirectory(Path.Combine(CentralData, "ToRemote"))
        Directory.CreateDirectory(Path.Combine(CentralData, "BatchClasses"))
        File.WriteAllText(Path.Combine(CentralData, "ToRemote", "31.xml"), "<Batch Id=""31"" />")
        File.WriteAllText(Path.Combine(CentralData, "ToRemote", "32.xml"), "<Batch Id=""32"" />")
        File.WriteAllText(Path.Combine(CentralData, "BatchClasses", "Invoices.xml"), "<BatchClass />")
        Using oClient As New Client()
            Assert.False(oClient.GetBatches())
            Assert.True(oClient.GetBatches())
            Assert.True(oClient.GetBatches())
            ' The first call takes Invoices and its count is not checked; the next finds nothing
            ' changed, and rewriting the file makes the count 1.
            oClient.GetClasses()
            ' Only the classes that are new or changed at the site are taken and counted.
            Assert.Equal(0, oClient.GetClasses())
            File.WriteAllText(Path.Combine(CentralData, "BatchClasses", "Invoices.xml"), "<BatchClass Version=""2"" />")
            Assert.Equal(1, oClient.GetClasses())
        End Using
        Assert.Equal("<BatchClass Version=""2"" />", File.ReadAllText(Path.Combine(ServerPath, "ACIClient", "BatchClasses", "Invoices.xml")))
        Assert.True(File.Exists(Path.Combine(ServerPath, "ACIClient", "Inbox", "32.xml")))
        Assert.Empty(Directory.GetFiles(Path.Combine(CentralData, "ToRemote")))
    End Sub

    <Fact>
    Public Sub PollsOnTheServersScheduleAndRetriesAfterAFailure()
        File.WriteAllText(Path.Combine(CentralData, "PollingSettings.xml"), "<PollingSettings RSAPollingStart=""2026-01-01T09:00:00"" RSAPollingInterval=""3600"" RSARetryInterval=""600"" RSARetryMax=""1900"" />")
        Try
            Dim oConnect As New ServerConnect()
            ' Polls start at 09:00 every 3600 s and so fall on the hour; at 10:20 the next one is
            ' 11:00.
            Assert.Equal(#1/2/2026 11:00:00 AM#, oConnect.GetNextConnectTime(#1/2/2026 10:20:00 AM#))
            ' This records a failure at 10:05, after which the 600 s retries apply.
            oConnect.SetLastAttemptStatus(#1/2/2026 10:05:00 AM#, dorvolinLastConnectStatus.dorvolinLastConnectFail)
            ' The first retry falls in the current minute, before the next poll.
            Assert.Equal(oConnect.GetTimeMinute(Date.Now), oConnect.GetNextConnectTime(Date.Now))
        Finally
            File.Delete(Path.Combine(CentralData, "PollingSettings.xml"))
        End Try
    End Sub

    <Fact>
    Public Sub UploadEndsWhenTheServerRefusesOrCantBeReached()
        File.WriteAllText(Path.Combine(Outbox, "16.xml"), "<Batch Id=""16"" />")
        Try
            ' Refused (the worker asks for no credentials): the upload ends until the next check.
            SetCredentials("admin", "wrong")
            ' Wait(20000) bounds the call, so true means that UploadBatch returned within 20 s
            ' instead of waiting for credentials.
            Assert.True(Threading.Tasks.Task.Run(AddressOf New ServerConnect().UploadBatch).Wait(20000))
            SetCredentials("admin", Password)
            ' Not reached: the upload ends as a failed attempt, after which the retries apply.
            WriteACConfig("", FreePort())
            Dim oConnect As New ServerConnect()
            Assert.True(Threading.Tasks.Task.Run(AddressOf oConnect.UploadBatch).Wait(20000))
            Dim dtLast As Date, nStatus As dorvolinLastConnectStatus
            oConnect.GetLastAttemptStatus(dtLast, nStatus)
            Assert.Equal(dorvolinLastConnectStatus.dorvolinLastConnectFail, nStatus)
            Assert.True(File.Exists(Path.Combine(Outbox, "16.xml")))
        Finally
            SetCredentials("admin", Password)
            ' The configuration, the credentials and the batch are restored even if an assert
            ' fails.
            WriteACConfig("")
            File.Delete(Path.Combine(Outbox, "16.xml"))
        End Try
    End Sub

    <Fact>
    Public Sub RefusedStatusCheckOrClassesReachTheCaller()
        ' Refused, with no credentials dialog (a status check after the dialog has been shown): the
        ' error reaches the caller, not a status of 0 (the server holds the batch) or no new class.
        SetCredentials("admin", "wrong")
        Try
            Dim oConnect As New ServerConnect()
            ' Function lambdas are used because both calls return values.
            Assert.Throws(Of InvalidOperationException)(Function() oConnect.ACIClientCheckStatus(17))
            Assert.Throws(Of InvalidOperationException)(Function() oConnect.ACIClientGetClasses())
        Finally
            SetCredentials("admin", Password)
        End Try
    End Sub
End Class

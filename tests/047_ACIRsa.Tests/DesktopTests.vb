''' <summary>
''' The desktop start as a user runs it (mono ACIRsa.exe, no switch): the tray icon, the status window and
''' the download and upload workers (the program's own executable), which report to the window and take
''' its requests by WM_COPYDATA between processes. The user's clicks are made with xdotool.
''' </summary>
Public Class DesktopTests
    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs before each one; Prepare and
    ''' CreateDirectory leave existing folders as they are, which makes the repeat harmless.
    ''' </summary>
    Public Sub New()
        Prepare()
        For Each strFolder In {"BatchClasses", "ToRemote"}
            Directory.CreateDirectory(Path.Combine(CentralData, strFolder))
        Next
    End Sub

    <Fact>
    Public Sub TimerSyncsByItselfOnceTheWorkersReportReady()
        ' The start is the current minute with the seconds forced to zero, so a check every 60 s
        ' is already due. At 14:37:42 the start is written as 14:37 plus :00.
        File.WriteAllText(Path.Combine(CentralData, "PollingSettings.xml"), String.Format("<PollingSettings RSAPollingStart=""{0:yyyy-MM-ddTHH:mm}:00"" RSAPollingInterval=""60"" />", Date.Now))
        File.WriteAllText(Path.Combine(CentralData, "BatchClasses", "Orders.xml"), "<BatchClass />")
        File.WriteAllText(Path.Combine(Outbox, "21.xml"), "<Batch Id=""21"" />")
        File.WriteAllText(Path.Combine(Outbox, "22.xml"), "<Batch Id=""22"" />")
        Try
            ' The first check runs once the workers are ready: the upload worker sends the outbox.
            Assert.Equal(0, RunAgent("", 120, Sub()
                                                  WaitFor(Function() File.Exists(Path.Combine(CentralData, "Batches", "22.xml")), 60)
                                                  ' Shutdown writes the shutdown file so the agent
                                                  ' ends on its own and RunAgent's exit code can be
                                                  ' asserted as 0.
                                                  Shutdown()
                                              End Sub))
        Finally
            ' The settings file sits in the shared central folder, so it is removed even on
            ' failure to keep its schedule out of later tests.
            File.Delete(Path.Combine(CentralData, "PollingSettings.xml"))
        End Try
        Assert.Empty(Directory.GetFiles(Outbox))
        Assert.True(File.Exists(Path.Combine(ServerPath, "ACIClient", "BatchClasses", "Orders.xml")))
    End Sub

    <Fact>
    Public Sub TrayIconShowsTheWindowWhoseSendAndDownloadReachTheWorkers()
        ' Each check disables the buttons until the server's status wait period has passed (300 s unless set).
        File.WriteAllText(Path.Combine(CentralData, "PollingSettings.xml"), "<PollingSettings RSAStatusPollingInterval=""60"" />")
        ' This file sets no RSAPollingStart, so the batches below have to move through the
        ' window's buttons.
        Try
            Assert.Equal(0, RunAgent("", 120, Sub()
                                                  ' The test waits until a window of class TrayIcon
                                                  ' exists, for up to 30 s.
                                                  WaitFor(Function() Xdotool("search --class TrayIcon").Length > 0, 30)
                                                  Threading.Thread.Sleep(5000)
                                                  ' Every matching window gets two left clicks 100 ms
                                                  ' apart, so the double-click works whichever window
                                                  ' xdotool lists.
                                                  For Each strIcon In Xdotool("search --class TrayIcon")
                                                      Xdotool("click --repeat 2 --delay 100 --window " & strIcon & " 1")
                                                  Next
                                                  ' The regexes are anchored and include the mnemonic
                                                  ' ampersand, so only the button captioned &Send
                                                  ' matches.
                                                  WaitFor(Function() Xdotool("search --onlyvisible --name ^&Send$").Length > 0, 10)
                                                  ' These files are written only after the window is
                                                  ' open, so only the clicks below can move them.
                                                  File.WriteAllText(Path.Combine(Outbox, "23.xml"), "<Batch Id=""23"" />")
                                                  File.WriteAllText(Path.Combine(CentralData, "ToRemote", "42.xml"), "<Batch Id=""42"" />")
                                                  File.WriteAllText(Path.Combine(CentralData, "ToRemote", "43.xml"), "<Batch Id=""43"" />")
                                                  Click("^&Send$")
                                                  WaitFor(Function() File.Exists(Path.Combine(CentralData, "Batches", "23.xml")), 30)
                                                  Threading.Thread.Sleep(2000)
                                                  Click("^&Download batches$")
                                                  WaitFor(Function() File.Exists(Path.Combine(ServerPath, "ACIClient", "Inbox", "43.xml")), 30)
                                                  Shutdown()
                                              End Sub))
        Finally
            File.Delete(Path.Combine(CentralData, "PollingSettings.xml"))
        End Try
        Assert.True(File.Exists(Path.Combine(ServerPath, "ACIClient", "Inbox", "42.xml")))
        Assert.Empty(Directory.GetFiles(Path.Combine(CentralData, "ToRemote")))
    End Sub

    <Fact>
    Public Sub TimerDownloadsTheServersBatchesWhenNoClassIsNew()
        File.WriteAllText(Path.Combine(CentralData, "PollingSettings.xml"), EveryMinute())
        ' The central class files are cleared so that only the two written below exist.
        For Each strFile In Directory.GetFiles(Path.Combine(CentralData, "BatchClasses"))
            File.Delete(strFile)
        Next
        ' The same two classes with the same content go to both the central and the client
        ' folders, so no class is new, which is the case the test name covers.
        For Each strFolder In {Path.Combine(CentralData, "BatchClasses"), Path.Combine(ServerPath, "ACIClient", "BatchClasses")}
            Directory.CreateDirectory(strFolder)
            File.WriteAllText(Path.Combine(strFolder, "Invoices.xml"), "<BatchClass Name=""Invoices"" />")
            File.WriteAllText(Path.Combine(strFolder, "Orders.xml"), "<BatchClass Name=""Orders"" />")
        Next
        File.WriteAllText(Path.Combine(Outbox, "11.xml"), "<Batch Id=""11"" />")
        File.WriteAllText(Path.Combine(Outbox, "12.xml"), "<Batch Id=""12"" />")
        File.WriteAllText(Path.Combine(CentralData, "ToRemote", "31.xml"), "<Batch Id=""31"" />")
        File.WriteAllText(Path.Combine(CentralData, "ToRemote", "32.xml"), "<Batch Id=""32"" />")
        ' The client inbox is removed so that a 32.xml found there can only come from this run.
        If Directory.Exists(Path.Combine(ServerPath, "ACIClient", "Inbox")) Then Directory.Delete(Path.Combine(ServerPath, "ACIClient", "Inbox"), True)
        Try
            ' The first check sends the outbox and, with no class new, downloads the server's batches.
            Assert.Equal(0, RunAgent("", 150, Sub()
                                                  ' Shutdown sits in Finally so the agent is told to
                                                  ' end even if the wait fails.
                                                  Try
                                                      WaitFor(Function() File.Exists(Path.Combine(ServerPath, "ACIClient", "Inbox", "32.xml")), 90)
                                                  Finally
                                                      Shutdown()
                                                  End Try
                                              End Sub))
        Finally
            File.Delete(Path.Combine(CentralData, "PollingSettings.xml"))
        End Try
        ' Batch 12 at the centre shows that the same check also sent the outbox.
        Assert.True(File.Exists(Path.Combine(CentralData, "Batches", "12.xml")))
        Assert.Empty(Directory.GetFiles(Path.Combine(CentralData, "ToRemote")))
    End Sub

    <Fact>
    Public Sub StaysInTheTrayWhileTheServerIsDown()
        ' The settings last read from the server: a check every minute, each of which fails.
        File.WriteAllText(Path.Combine(ServerPath, "ACIClient", "PollingSettings.xml"), EveryMinute())
        ' The server address is set to a port from FreePort, so the test name's server-down case
        ' holds and each check fails.
        WriteACConfig("", FreePort())
        ' This flag is set inside the lambda and read after RunAgent returns.
        Dim bStayed As Boolean
        Try
            Assert.Equal(0, RunAgent("", 120, Sub()
                                                  Try
                                                      WaitFor(Function() Xdotool("search --class TrayIcon").Length > 0, 30)
                                                      ' The icon is sampled again 15 s after it first
                                                      ' appeared.
                                                      Threading.Thread.Sleep(15000)
                                                      bStayed = Xdotool("search --class TrayIcon").Length > 0
                                                  Finally
                                                      Shutdown()
                                                  End Try
                                              End Sub))
        Finally
            ' The one-argument form is used to restore the configuration for later tests.
            WriteACConfig("")
        End Try
        Assert.True(bStayed)
    End Sub

    <Fact>
    Public Sub WrongStoredPasswordIsAskedForUntilTheRightOneSendsTheBatch()
        File.WriteAllText(Path.Combine(Outbox, "13.xml"), "<Batch Id=""13"" />")
        Dim astrDialogs As New List(Of String)
        ' Each pass waits for a credentials dialog whose window id is not yet in astrDialogs, so
        ' the second pass needs a new dialog that appears after the wrong password; the dots in
        ' the regex match the spaces of the title.
        Assert.Equal(0, RunWithWrongStoredPassword(150, Sub()
                                                            For Each strPassword In {"wrong", Password}
                                                                WaitFor(Function() Xdotool("search --onlyvisible --name ^Capture.Server.Credentials$").Except(astrDialogs).Any(), 60)
                                                                astrDialogs.Add(Xdotool("search --onlyvisible --name ^Capture.Server.Credentials$").Except(astrDialogs).First())
                                                                ' The user (its box has the focus), Tab, the password and Enter (OK).
                                                                For Each strKeys In {"type --delay 50 admin", "key Tab", "type --delay 50 " & strPassword, "key Return"}
                                                                    Xdotool(strKeys)
                                                                Next
                                                            Next
                                                            WaitFor(Function() File.Exists(Path.Combine(CentralData, "Batches", "13.xml")), 60)
                                                        End Sub))
        Assert.Equal(2, astrDialogs.Count)
        Assert.False(File.Exists(Path.Combine(Outbox, "13.xml")))
    End Sub

    <Fact>
    Public Sub ShutdownFileEndsTheAgentWhileTheCredentialsDialogIsOpen()
        ' The test only waits for the dialog; RunWithWrongStoredPassword writes the shutdown file
        ' in its Finally while the dialog is still open, and the asserted 0 shows that the agent
        ' ended.
        Assert.Equal(0, RunWithWrongStoredPassword(60, Sub() WaitFor(Function() Xdotool("search --onlyvisible --name ^Capture.Server.Credentials$").Any(), 60)))
    End Sub

    ''' <summary>Runs the agent (a check every minute) with a wrong stored password, then the shutdown file.</summary>
    Private Shared Function RunWithWrongStoredPassword(nSeconds As Integer, oWhileRunning As Action) As Integer
        ' These settings go in the client's copy, so a check is due every minute even without
        ' reaching the server.
        File.WriteAllText(Path.Combine(ServerPath, "ACIClient", "PollingSettings.xml"), EveryMinute())
        ' The stored password "old" differs from Password, so the first attempt is refused.
        SetCredentials("admin", "old")
        Try
            Return RunAgent("", nSeconds, Sub()
                                              Try
                                                  oWhileRunning()
                                              Finally
                                                  Shutdown()
                                              End Try
                                          End Sub)
        Finally
            ' Finally restores the right password so that later tests can authenticate.
            SetCredentials("admin", Password)
        End Try
    End Function

    ''' <summary>Polling settings with a check every minute from now.</summary>
    Private Shared Function EveryMinute() As String
        ' At 09:14:50 this writes start 09:14:00, with interval, retry interval and retry maximum
        ' all 60 s.
        Return String.Format("<PollingSettings RSAPollingStart=""{0:yyyy-MM-ddTHH:mm}:00"" RSAPollingInterval=""60"" RSARetryInterval=""60"" RSARetryMax=""60"" />", Date.Now)
    End Function

    Private Shared Sub Shutdown()
        ' The file is empty because its presence in the local folder is the signal.
        File.WriteAllText(Path.Combine(LocalPath, "RSAShutD.txt"), "")
    End Sub

    ''' <summary>Clicks the window's button of that name as a user does: the pointer on it, then the left button.</summary>
    Private Shared Sub Click(strName As String)
        ' The quotes keep a name with spaces as one xdotool argument. Indexing (0) fails the test
        ' if no visible window matches. The point 5,5 lies inside the button.
        Xdotool("mousemove --window " & Xdotool("search --onlyvisible --name """ & strName & """")(0) & " 5 5 click 1")
    End Sub

    Private Shared Function Xdotool(strArgs As String) As String()
        Using oRun = Process.Start(New ProcessStartInfo("xdotool", strArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            ' All output is read before WaitForExit, so a full output pipe cannot block xdotool.
            Dim strOut = oRun.StandardOutput.ReadToEnd()
            oRun.WaitForExit()
            ' RemoveEmptyEntries makes no match an empty array, which callers test with Length or
            ' Any.
            Return strOut.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function
End Class

''' <summary>
''' The desktop start as a user runs it (mono ACIRsa.exe, no switch): the tray icon, the status window and
''' the download and upload workers (the program's own executable), which report to the window and take
''' its requests by WM_COPYDATA between processes. The user's clicks are made with xdotool.
''' </summary>
Public Class DesktopTests
    Public Sub New()
        Prepare()
        For Each strFolder In {"BatchClasses", "ToRemote"}
            Directory.CreateDirectory(Path.Combine(CentralData, strFolder))
        Next
    End Sub

    <Fact>
    Public Sub TimerSyncsByItselfOnceTheWorkersReportReady()
        File.WriteAllText(Path.Combine(CentralData, "PollingSettings.xml"), String.Format("<PollingSettings RSAPollingStart=""{0:yyyy-MM-ddTHH:mm}:00"" RSAPollingInterval=""60"" />", Date.Now))
        File.WriteAllText(Path.Combine(CentralData, "BatchClasses", "Orders.xml"), "<BatchClass />")
        File.WriteAllText(Path.Combine(Outbox, "21.xml"), "<Batch Id=""21"" />")
        File.WriteAllText(Path.Combine(Outbox, "22.xml"), "<Batch Id=""22"" />")
        Try
            ' The first check runs once the workers are ready: the upload worker sends the outbox.
            Assert.Equal(0, RunAgent("", 120, Sub()
                                                  WaitFor(Function() File.Exists(Path.Combine(CentralData, "Batches", "22.xml")), 60)
                                                  Shutdown()
                                              End Sub))
        Finally
            File.Delete(Path.Combine(CentralData, "PollingSettings.xml"))
        End Try
        Assert.Empty(Directory.GetFiles(Outbox))
        Assert.True(File.Exists(Path.Combine(ServerPath, "ACIClient", "BatchClasses", "Orders.xml")))
    End Sub

    <Fact>
    Public Sub TrayIconShowsTheWindowWhoseSendAndDownloadReachTheWorkers()
        ' Each check disables the buttons until the server's status wait period has passed (300 s unless set).
        File.WriteAllText(Path.Combine(CentralData, "PollingSettings.xml"), "<PollingSettings RSAStatusPollingInterval=""60"" />")
        Try
            Assert.Equal(0, RunAgent("", 120, Sub()
                                                  WaitFor(Function() Xdotool("search --class TrayIcon").Length > 0, 30)
                                                  Threading.Thread.Sleep(5000)
                                                  For Each strIcon In Xdotool("search --class TrayIcon")
                                                      Xdotool("click --repeat 2 --delay 100 --window " & strIcon & " 1")
                                                  Next
                                                  WaitFor(Function() Xdotool("search --onlyvisible --name ^&Send$").Length > 0, 10)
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

    Private Shared Sub Shutdown()
        File.WriteAllText(Path.Combine(LocalPath, "RSAShutD.txt"), "")
    End Sub

    ''' <summary>Clicks the window's button of that name as a user does: the pointer on it, then the left button.</summary>
    Private Shared Sub Click(strName As String)
        Xdotool("mousemove --window " & Xdotool("search --onlyvisible --name """ & strName & """")(0) & " 5 5 click 1")
    End Sub

    Private Shared Function Xdotool(strArgs As String) As String()
        Using oRun = Process.Start(New ProcessStartInfo("xdotool", strArgs) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            Dim strOut = oRun.StandardOutput.ReadToEnd()
            oRun.WaitForExit()
            Return strOut.Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Using
    End Function
End Class

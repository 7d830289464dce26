Imports Galtarix.RENLETEC.Configuration
Imports Res = DBUtil.My.Resources.Resources

''' <summary>
''' The program's own start (My.MyApplication): the splash, the connection and logon, the main window,
''' the support tab's schema dump and the install of the product's own instance from the command line.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub TheStartOpensTheMainWindowInThePlaceOfTheSplash()
        InstallDatabase()
        Dim bSplashOpen As Boolean = True
        Dim nTabs As Integer
        Using oAnswer As New DialogAnswerer
            ' DialogAnswerer's timer calls this handler on the form's thread; it records the state
            ' when frmMain appears and then closes the window so that Run below can return.
            oAnswer.Handle = Sub(oForm As Form)
                                 If TypeOf oForm Is frmMain Then
                                     ' Checked at the moment frmMain is seen, so False means the
                                     ' splash had already closed when the main window showed.
                                     bSplashOpen = Application.OpenForms.OfType(Of Galtarix.AscentCapture.UserInterface.SplashForm)().Any()
                                     nTabs = CType(oForm, frmMain).tabMain.TabPages.Count
                                     oForm.Close()
                                 End If
                             End Sub
            ' Runs the program's whole start on this thread with no arguments; it returns once the
            ' handler above closes the main window.
            DBUtil.My.MyProject.Application.Run(New String() {})
            ' No message box appeared at any point of the start.
            Assert.Empty(oAnswer.Messages)
        End Using
        Assert.False(bSplashOpen)
        ' Without /SupportTab the support tab stays out.
        Assert.Equal(5, nTabs)
    End Sub

    <Fact>
    Public Sub TheStartWithoutTheCaptureFoldersSaysThatTheProductIsNotInstalled()
        ' Points the registry's ServerPath at a folder that does not exist, so the start cannot
        ' find the capture folders.
        AscentInfo.SetRegistrySetting("ServerPath", Path.Combine(ServerPath, "Missing"), True)
        Try
            Using oAnswer As New DialogAnswerer
                DBUtil.My.MyProject.Application.Run(New String() {})
                ' The program replaces the product tokens in the resource text before showing it,
                ' so the expected text goes through the same replacement.
                Assert.Equal(Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(Res.NotInstalled), oAnswer.Messages.Single())
            End Using
        Finally
            ' Restored in Finally because the tests' configuration, data and servers all live
            ' under the real ServerPath.
            AscentInfo.SetRegistrySetting("ServerPath", ServerPath, True)
        End Try
        ' The start stops at the message and the main window is never opened.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(f) TypeOf f Is frmMain)
    End Sub

    <Fact>
    Public Sub TheStartWithSupportTabDumpsTheSchemaBeforeTheMainWindowOpens()
        InstallDatabase()
        Dim strSchema As String = Path.Combine(ServerPath, "Schema")
        ' Deleting the Schema folder first means the wait below can only see files that this run
        ' writes.
        If Directory.Exists(strSchema) Then Directory.Delete(strSchema, True)
        ' The process is polled rather than awaited, because with /SupportTab the main window
        ' keeps it running after the dump.
        Using oProcess As Process = CommandLineTests.Start("/SupportTab")
            Try
                Dim dtmEnd As DateTime = DateTime.Now.AddSeconds(60)
                ' Waits in 100 ms steps for up to 60 seconds; the loop ends early if the process
                ' exits, which the next assertion then reports.
                While Not File.Exists(Path.Combine(strSchema, "Statistics.txt")) AndAlso Not oProcess.HasExited AndAlso DateTime.Now < dtmEnd
                    Threading.Thread.Sleep(100)
                End While
                ' The main window stays open after the dump.
                Assert.False(oProcess.HasExited)
            Finally
                ' Kill closes the main window that is still open, so no process outlives the test.
                If Not oProcess.HasExited Then oProcess.Kill()
            End Try
        End Using
        ' Besides Statistics.txt the dump writes System.txt, whose TABLE_NAME lines include
        ' BatchCatalog.
        Assert.Contains("TABLE_NAME: BatchCatalog", File.ReadAllLines(Path.Combine(strSchema, "System.txt")))
    End Sub

    <Fact>
    Public Sub InstallWithoutADatabaseSystemInstallsTheProductsOwnInstance()
        ResetConfig()
        Dim strDatabase As String = "Own" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The empty Database group leaves no DBMS chosen, while the SqlServer group names the
        ' product's own instance, the database and SQL Server authentication; from this the
        ' install picks the own instance.
        File.WriteAllText(ConfigFile, "<DorvolinConfig><Database /><SqlServer><StandardInstance>" & StandardName & "</StandardInstance><Database>" & strDatabase & "</Database><Authentication>SqlServer</Authentication></SqlServer></DorvolinConfig>")
        Assert.Equal(0, CommandLineTests.Run("/Install /siteid:3 /sitename:East"))
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        Assert.True(oConfig.IsDatabaseInstalled)
        ' The configuration is marked as using the product's own instance, and that instance's
        ' address becomes DatabaseServer.
        Assert.True(oConfig.IsAscentCaptureInstance)
        Assert.Equal(StandardName, oConfig.DatabaseServer)
        ' The new database file lands in the Standard data folder that TestServers gives the own
        ' instance.
        Assert.True(File.Exists(Path.Combine(ServerPath, "Standard", strDatabase & ".mdf")))
        Assert.Equal("East", CStr(QueryValue("SELECT SiteName FROM SiteInfo")))
    End Sub

End Class

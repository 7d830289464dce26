''' <summary>
''' The switches that work on the install's files and registry, run from the program's start.
''' </summary>
Public Class InstallJobTests

    ''' <summary>
    ''' xUnit calls the constructor once per test, so Prepare runs before each test.
    ''' </summary>
    Public Sub New()
        Prepare()
    End Sub

    Private Shared Function LogText() As String
        ' A missing log reads as empty, so a job that wrote no log fails the Contains assertion
        ' instead of throwing.
        Return If(File.Exists(LogFile), File.ReadAllText(LogFile), "")
    End Function

    Private Shared Function MakeFiles(ByVal strFolder As String, ParamArray astrFiles As String()) As String
        ' Names are relative to a folder under Root, and each file holds its own relative name;
        ' for example Scan.prof later reads back as "ScannerProfiles\Fast\Scan.prof".
        strFolder = Path.Combine(Root, strFolder)
        For Each strFile As String In astrFiles
            ' Creates any subfolder that a name such as Tools\Help.lnk needs before the file is
            ' written.
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(strFolder, strFile)))
            File.WriteAllText(Path.Combine(strFolder, strFile), strFile)
        Next
        Return strFolder
    End Function

    <Fact>
    Public Sub ShortcutCleanupDeletesTheListedShortcutsAndTheFolderOnceEmpty()
        Dim strFolder As String = MakeFiles("Shortcuts", "Scan.lnk", "Admin.lnk", "Tools\Help.lnk")
        ' Missing.lnk in the list is passed over without failing, and the unlisted Tools\Help.lnk
        ' keeps its subfolder and the folder.
        Assert.Equal(0, Run("/ShortcutCleanup /programdir:" & strFolder & " /linkspath:" & WriteList("links.txt", "Scan.lnk", "Admin.lnk", "Missing.lnk")))
        Assert.Equal({Path.Combine(strFolder, "Tools", "Help.lnk")}, Directory.GetFiles(strFolder, "*", SearchOption.AllDirectories))
        ' A subfolder keeps the folder, even an empty one.
        Assert.Equal(0, Run("/ShortcutCleanup /programdir:" & strFolder & " /linkspath:" & WriteList("links.txt", "Tools\Help.lnk")))
        Assert.True(Directory.Exists(strFolder))
        ' With Tools gone the folder is empty, and the next run removes it even though its one
        ' listed shortcut no longer exists.
        Directory.Delete(Path.Combine(strFolder, "Tools"))
        Assert.Equal(0, Run("/ShortcutCleanup /programdir:" & strFolder & " /linkspath:" & WriteList("links.txt", "Scan.lnk")))
        Assert.False(Directory.Exists(strFolder))
    End Sub

    <Fact>
    Public Sub ReportCleanupDeletesTheListedTemplatesSkippingCommentsAndBlankLines()
        Dim strFolder As String = MakeFiles("Reports", "Batch.rpt", "User.rpt", "#Keep.rpt")
        ' Traced: "# templates" and the blank line are skipped, "  Batch.rpt  " is trimmed, and
        ' "#Keep.rpt" counts as a comment, so only Batch.rpt and User.rpt are deleted; the missing
        ' Gone.rpt is ignored.
        Assert.Equal(0, Run("/ReportCleanup /programdir:" & strFolder & " /reportpath:" & WriteList("reports.txt", "# templates", "", "  Batch.rpt  ", "User.rpt", "#Keep.rpt", "Gone.rpt")))
        Assert.Equal({Path.Combine(strFolder, "#Keep.rpt")}, Directory.GetFiles(strFolder))
    End Sub

    <Fact>
    Public Sub KCLanguageIDWritesTheLanguageOfTheProductsLocalizationID()
        ' The LCID of the product's configured culture, so the third line below matches whatever
        ' culture this machine has.
        Dim strID As String = Globalization.CultureInfo.GetCultureInfo(Galtarix.RENLETEC.Configuration.AscentInfo.GetCultureInfoName()).LCID.ToString()
        ' Each line is split on #: only the third line starts with the product's LCID, since the
        ' first does not start with a number and the second names another language.
        Dim strIDs As String = WriteList("locids.txt", "VALIDATION OPERATOR'S STATION ID#fb#", "9999#xx#Other", strID & "#zz#Product")
        Dim strOut As String = Path.Combine(Root, "language.txt")
        Assert.Equal(0, Run("/KCLanguageID /LocIDPath:" & strIDs & " /logfile:" & strOut))
        ' The second field of the matching line becomes the whole content of the file given as
        ' logfile.
        Assert.Equal("zz", File.ReadAllText(strOut))
        ' Version 8.0 asks the engine by its own ProgId.
        SetValue(InstallKey, "CurrentVersion", "8.0")
        Try
            File.Delete(strOut)
            Assert.Equal(0, Run("/KCLanguageID /LocIDPath:" & strIDs & " /logfile:" & strOut))
            Assert.Equal("zz", File.ReadAllText(strOut))
        Finally
            ' Set back to 11.0, the version the other tests run with.
            SetValue(InstallKey, "CurrentVersion", "11.0")
        End Try
        ' No line of the language: English.
        Assert.Equal(0, Run("/KCLanguageID /LocIDPath:" & WriteList("locids.txt", "9999#xx#Other") & " /logfile:" & strOut))
        ' When no line matches, the job writes en and still returns 0.
        Assert.Equal("en", File.ReadAllText(strOut))
    End Sub

    <Fact>
    Public Sub PatchActionsLogsItsOptions()
        Assert.Equal(0, Run("/PatchActions /installtype:Client /upgrade:1 /logfile:" & LogFile))
        ' Options that were not passed are logged as empty brackets.
        Assert.Contains("installtype: [Client], upgrade: [1], uilevel: [], auto: []", LogText())
    End Sub

    <Fact>
    Public Sub ReportingCopiesTheConfigurationAndWritesTheIniOnce()
        ' The reporting client's folder under the machine-wide application data, where the job
        ' copies config2.xml.
        Dim strClient As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Galtarix", "Reporting", "Client")
        Dim strConfig As String = Path.Combine(strClient, "Configuration", "config2.xml")
        ' Removing an earlier copy first means the check below shows that this run did the copy.
        If File.Exists(strConfig) Then File.Delete(strConfig)
        File.WriteAllText(Path.Combine(ExePath, "config2.xml"), "<config2 />")
        Assert.Equal(0, Run("/Reporting /logfile:" & LogFile))
        Assert.Equal("<config2 />", File.ReadAllText(strConfig))
        Assert.True(Directory.Exists(Path.Combine(strClient, "Log")))
        ' The ini points LOCATION at the server's Config folder and leaves WSAURL empty.
        Assert.Equal({"[Settings]", "ID=Common", "LOCATION=" & ServerPath & "\Config", "WSAURL="}, File.ReadAllLines(Path.Combine(ExePath, "Reporting.ini")))
        ' The reporting client is not installed here: its start fails and is logged.
        Assert.Contains("Configures Reporting error:", LogText())
        ' A second run does not write the deleted ini again, so the ini is written only on the
        ' first run.
        File.Delete(Path.Combine(ExePath, "Reporting.ini"))
        Assert.Equal(0, Run("/Reporting /logfile:" & LogFile))
        Assert.False(File.Exists(Path.Combine(ExePath, "Reporting.ini")))
        ' The copied config is removed so that it cannot affect later runs.
        File.Delete(strConfig)
    End Sub

    <Fact>
    Public Sub RegAsmRegistersAndUnregistersTheListedAssembliesWithTheFrameworksRegAsm()
        Const cm_strFramework As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"
        ' With no framework path in the registry, the job logs that RegAsm.exe is missing and
        ' still returns 0.
        Assert.Equal(0, Run("/RegAsm /logfile:" & LogFile))
        Assert.Contains("\RegAsm.exe] is not exist.", LogText())

        ' The framework's RegAsm.exe, made for the test: it notes its arguments.
        Dim strFramework As String = Path.Combine(Root, "Framework")
        Dim strCalls As String = Path.Combine(strFramework, "calls.txt")
        Directory.CreateDirectory(strFramework)
        ' A shell script named RegAsm.exe appends the arguments of each call as one line to
        ' calls.txt; the chmod below makes it executable.
        File.WriteAllText(Path.Combine(strFramework, "RegAsm.exe"), "#!/bin/sh" & vbLf & "echo ""$@"" >> '" & strCalls & "'" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(strFramework, "RegAsm.exe") & """").WaitForExit()
        ' The job finds RegAsm.exe through the framework's InstallPath value, which ends in a
        ' backslash.
        SetValue(cm_strFramework, "InstallPath", strFramework & "\")
        Try
            Assert.Equal(0, Run("/RegAsm"))
            Assert.Equal(0, Run("/RegAsm /Unregister:True"))
        Finally
            ' Removing the whole framework setup key brings later runs back to the missing-RegAsm
            ' case.
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Microsoft\NET Framework Setup", False)
        End Try
        Dim astrCalls As String() = File.ReadAllLines(strCalls)
        ' Every assembly of the build whose ComVisible classes have a ProgId, registered and unregistered.
        Assert.Equal(16, astrCalls.Length)
        ' Eight assemblies, each called once by the register run and once by the unregister run,
        ' give the 16 lines; the register form passes /codebase and /tlb with no file name.
        For Each strAssembly As String In {"ACUI", "Galtarix.ObroVia", "Galtarix.IKdoLib", "Galtarix.FenveLor", "Galtarix.DorvolinVariables", "Galtarix.Capture.ReportingCom", "Galtarix.PDFCompression", "NetScript"}
            Assert.Contains(ExePath & "\" & strAssembly & ".dll /codebase /tlb /silent", astrCalls)
        Next
        ' The unregister form names the type library file explicitly, as shown here for ObroVia.
        Assert.Contains(ExePath & "\Galtarix.ObroVia.dll /tlb:" & ExePath & "\Galtarix.ObroVia.tlb /unregister /silent", astrCalls)
    End Sub

    <Fact>
    Public Sub MsiBackupThenRestoreKeepsTheSettingsAndFoldersOverAnUpgrade()
        ' The service key whose Enabled value the backup keeps as ACIEnabled.
        Const cm_strAcis As String = "Software\Galtarix Image Products\Ascent Capture Service\ACIS\ACI Service"
        SetValue(InstallKey, "AppTitle", "Capture")
        ' PatchLevel 3 is the value that the backup keeps under the 3.0 key and that the restore
        ' brings back over the new 4.
        SetValue(InstallKey, "PatchLevel", "3")
        SetValue(InstallKey & "\Modules", "Scan", "1")
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey(cm_strAcis)
            oKey.SetValue("Enabled", 0, RegistryValueKind.DWord)
        End Using
        File.WriteAllText(Path.Combine(ExePath, "Ocr.exe"), "old")
        File.WriteAllText(Path.Combine(ExePath, "Ocr.exe.config"), "<configuration />")
        File.WriteAllText(Path.Combine(ExePath, "Fp.exe"), "old")
        ' Fp.exe is marked read-only, yet the check below still expects it replaced.
        File.SetAttributes(Path.Combine(ExePath, "Fp.exe"), FileAttributes.ReadOnly)
        MakeFiles("ServerFiles", "SharedScannerProfiles\Shared.prof")
        MakeFiles("Local", "ScannerProfiles\Fast\Scan.prof")
        ' The flag file that the backup writes to the temp folder and the restore deletes.
        Dim strFlagFile As String = Path.Combine(TempPath, "MSI_UpgradeB1B72A97EF3D.ini")

        Assert.Equal(0, Run("/MSI_backup /logfile:" & LogFile))
        Assert.Contains("BackupForUpgrade exit.", LogText())
        Dim abyDummy As Byte()
        ' Reads the dummy executable embedded in NetInstallUtil.exe; these are the bytes that each
        ' service exe must hold after the backup.
        Using oDummy As Stream = Reflection.Assembly.LoadFrom(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NetInstallUtil.exe")).GetManifestResourceStream("NetInstallUtil.DummyApp.exe"), oBytes As New MemoryStream
            oDummy.CopyTo(oBytes)
            abyDummy = oBytes.ToArray()
        End Using
        ' Ocr.exe now loads as an assembly named DummyService, so the old exe has been replaced.
        Assert.Equal("DummyService", Reflection.AssemblyName.GetAssemblyName(Path.Combine(ExePath, "Ocr.exe")).Name)
        For Each strService As String In {"Ocr", "Fp", "Release", "DorvolinPdf", "ACXMLAI", "ACIRsa"}
            Assert.Equal(abyDummy, File.ReadAllBytes(Path.Combine(ExePath, strService & ".exe")))
        Next
        ' The backup also removes the service's config file and leaves no DummyApp.exe of its own
        ' behind.
        Assert.False(File.Exists(Path.Combine(ExePath, "Ocr.exe.config")))
        Assert.False(File.Exists(Path.Combine(ExePath, "DummyApp.exe")))
        Assert.Equal("3", GetValue(BackupKey & "\3.0", "PatchLevel"))
        ' ServerPath is not among the values kept under the 3.0 backup key.
        Assert.Null(GetValue(BackupKey & "\3.0", "ServerPath"))
        Assert.Equal(0, GetValue(BackupKey, "ACIEnabled"))
        Assert.Equal("[MSI_Upgrade]", File.ReadAllText(strFlagFile).Trim())

        ' The upgrade's new install.
        SetValue(InstallKey, "PatchLevel", "4")
        ' The module value is removed and the version raised to 12.0, as after a new install; the
        ' restore must bring the module back but keep 12.0.
        SetValue(InstallKey & "\Modules", "Scan", Nothing)
        SetValue(InstallKey, "CurrentVersion", "12.0")
        ' A bare ACConfig.xml that the restore must rewrite with RemoteSite="0".
        File.WriteAllText(Path.Combine(ServerPath, "Config", "ACConfig.xml"), "<ACConfig />")
        ' Deleting the local scanner profiles tests that the restore copies them back from the
        ' backup.
        Directory.Delete(Path.Combine(LocalPath, "ScannerProfiles"), True)
        Try
            Assert.Equal(0, Run("/MSI_restore /logfile:" & LogFile))
            Assert.Contains("RestoreFromUpgrade exit.", LogText())
            Assert.Equal("3", GetValue(InstallKey, "PatchLevel"))
            Assert.Equal("1", GetValue(InstallKey & "\Modules", "Scan"))
            Assert.Equal("12.0", GetValue(InstallKey, "CurrentVersion"))
            ' A finished restore removes its 3.0 backup key, the FlagFile value and the flag file.
            Assert.Null(Registry.LocalMachine.OpenSubKey(BackupKey & "\3.0"))
            Assert.Null(GetValue(BackupKey, "FlagFile"))
            Assert.False(File.Exists(strFlagFile))
            Assert.Contains("RemoteSite=""0""", File.ReadAllText(Path.Combine(ServerPath, "Config", "ACConfig.xml")))
            Assert.Equal("ScannerProfiles\Fast\Scan.prof", File.ReadAllText(Path.Combine(LocalPath, "ScannerProfiles", "Fast", "Scan.prof")))
        Finally
            SetValue(InstallKey, "CurrentVersion", "11.0")
            ' Deleting the backup key in Finally keeps a failed restore from leaving backup values
            ' for later tests.
            Registry.LocalMachine.DeleteSubKeyTree(BackupKey, False)
        End Try
    End Sub
End Class

Imports System.Xml.Linq
Imports Galtarix.RENLETEC.Configuration
Imports Microsoft.Win32

''' <summary>
''' One test a command-line job: DBUtil.exe runs as the installer starts it, with its switches,
''' against the database that the program's install created; the results are read from the
''' database, the files, the registry, the capture log and the exit code.
''' </summary>
Public Class CommandLineTests

    ''' <summary>
    ''' This is the product's install key under HKEY_LOCAL_MACHINE. The PatchDB test sets a value
    ''' here before its run and checks that the program removed it.
    ''' </summary>
    Private Const cm_strInstallKey As String = "SOFTWARE\Galtarix Image Products\Ascent Capture\3.0"

    Private Shared ReadOnly Property LogFile As String
        Get
            ' Run reads this log before and after each run, so it can keep only the lines that the
            ' run appended.
            Return Path.Combine(ServerPath, "Logs", "err.txt")
        End Get
    End Property

    Private Shared Function LogLines() As String()
        ' A missing log counts as empty. A run that creates the log then reports all of its lines,
        ' because the count taken before the run is zero.
        Return If(File.Exists(LogFile), File.ReadAllLines(LogFile), New String() {})
    End Function

    ''' <summary>
    ''' Runs the program with the switches and returns its exit code; oLog gets what it wrote to the
    ''' capture log. Mono now and then aborts (exit 134) at the end of this single-instance program:
    ''' the instance pipe, closed at the exit, wakes a thread-pool thread while the runtime shuts
    ''' down. Such a run is made again.
    ''' </summary>
    Friend Shared Function Run(ByVal strSwitches As String, Optional ByVal oLog As List(Of String) = Nothing) As Integer
        ' The line count is taken before the start, so only lines appended during this run reach
        ' oLog. Lines that other writers append meanwhile would be collected too.
        Dim nBefore As Integer = LogLines().Length
        Using oProcess As Process = Start(strSwitches)
            ' A run still going after 60000 ms, one minute, is killed and fails the test rather
            ' than stalling the suite.
            If Not oProcess.WaitForExit(60000) Then
                oProcess.Kill()
                Assert.True(False, "DBUtil " & strSwitches & " did not end.")
            End If
            ' The retry gets the same oLog, which is still empty at this point. The new call takes
            ' its own line count, so the lines of the aborted run are not collected.
            If oProcess.ExitCode = 134 Then
                Return Run(strSwitches, oLog)
            End If
            ' oLog is optional. Tests that don't read the log pass nothing and get only the exit
            ' code.
            If oLog IsNot Nothing Then
                oLog.AddRange(LogLines().Skip(nBefore))
            End If
            ' The exit code is returned unchanged, so tests compare it with 0, with 1 or with the
            ' CommandLineJobs exclusive codes.
            Return oProcess.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Starts the program with the switches, as the installer or a user does.
    ''' </summary>
    Friend Shared Function Start(ByVal strSwitches As String) As Process
        ' The program runs under mono with its full path quoted, so a base folder containing
        ' spaces stays one argument. UseShellExecute must be False for the environment variable
        ' below to apply.
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DBUtil.exe") & """ " & strSwitches) With {.UseShellExecute = False}
        ' MONO_IOMAP=all lets Mono resolve Windows-style paths case-insensitively and with
        ' backslashes.
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        Return Process.Start(oStart)
    End Function

    ''' <summary>
    ''' This holds the name of the shared database. It stays Nothing until the first
    ''' ConfigureSharedDatabase call installs it, and it is then reused for the rest of the process.
    ''' </summary>
    Private Shared m_strShared As String

    ''' <summary>
    ''' A database that the program's install created, made once for the tests that leave it in place
    ''' (each sets what it relies on), and configured again for each of them.
    ''' </summary>
    Private Shared Sub ConfigureSharedDatabase()
        ' The first call only installs, relying on InstallDatabase leaving the configuration
        ' pointed at the new database, as the UnInstall test below shows by dropping that same
        ' database.
        If m_strShared Is Nothing Then
            m_strShared = InstallDatabase()
            Return
        End If
        ' Later calls reset the configuration, because other tests point it at their own
        ' databases. The shared database is then set back, marked as both created and installed.
        ResetConfig()
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        oConfig.SetDbmsSqlServer(ServerName, m_strShared, True, User, Password)
        oConfig.IsCreatedDatabase = True
        oConfig.IsDatabaseInstalled = True
    End Sub

    Private Shared Sub DeleteFile(ByVal strFile As String)
        ' The file is deleted only if present, so cleanup in a Finally doesn't throw when the test
        ' never made it.
        If File.Exists(strFile) Then File.Delete(strFile)
    End Sub

    Private Shared Function InstallKey() As RegistryKey
        ' CreateSubKey opens the key writable, creating it if it is missing. The callers dispose
        ' it with Using.
        Return Registry.LocalMachine.CreateSubKey(cm_strInstallKey)
    End Function

    ''' <summary>
    ''' The column is probed by selecting it. A COMException from the query counts as the column
    ''' being absent; any other exception propagates.
    ''' </summary>
    Private Shared Function HasColumn(ByVal strTable As String, ByVal strColumn As String) As Boolean
        Try
            QueryValue("SELECT " & strColumn & " FROM " & strTable)
            Return True
        Catch ex As Runtime.InteropServices.COMException
            Return False
        End Try
    End Function

    Private Shared Function ProcedureCount() As Integer
        ' The query counts the procDeleteStats procedures plus procCountStatsRecords. The tests
        ' expect 0 at schema level 0 and 7 once patched.
        Return CInt(QueryValue("SELECT COUNT(*) FROM INFORMATION_SCHEMA.ROUTINES WHERE ROUTINE_NAME LIKE 'procDeleteStats%' OR ROUTINE_NAME = 'procCountStatsRecords'"))
    End Function

    ''' <summary>
    ''' This puts the database at a known level, whatever an earlier test left. Both calls go from
    ''' the level read when the database was opened to eLevel.
    ''' </summary>
    Private Shared Sub SetSchemaLevel(ByVal eLevel As Galtarix.IKdoLib.DorvolinServicePackNum)
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Open()
            Dim eFrom As Galtarix.IKdoLib.DorvolinServicePackNum = oDb.ServicePack
            oDb.ChangeSchemaLevel(True, eFrom, eLevel)
            oDb.ChangeSchemaLevel(False, eFrom, eLevel)
        End Using
    End Sub

    <Fact>
    Public Sub InstallCreatesTheConfiguredDatabaseWithTheSiteOfTheCommandLineOnce()
        ResetConfig()
        ' A fresh name on each run, "Cli" plus eight hex digits, keeps runs and tests out of each
        ' other's databases.
        Dim strDatabase As String = "Cli" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        oConfig.SetDbmsSqlServer(ServerName, strDatabase, True, User, Password)
        ' The database is marked not installed, so /Install creates it rather than reporting that
        ' it is installed already.
        oConfig.IsDatabaseInstalled = False

        Assert.Equal(0, Run("/Install /siteid:12 /sitename:North"))
        Assert.True(GetIDorvolinConfig().IsDatabaseInstalled)
        Assert.True(GetIDorvolinConfig().IsCreatedDatabase)
        Assert.Equal(12, CInt(QueryValue("SELECT SiteID FROM SiteInfo")))
        Assert.Equal("North", CStr(QueryValue("SELECT SiteName FROM SiteInfo")))
        Assert.Equal(1, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))
        Assert.False(File.Exists(Path.Combine(ServerPath, "Site.tmp")))

        ' Installed already: nothing changes, and the log says why.
        Dim oLog As New List(Of String)
        ' The second install has other site values, yet it still exits 0. Single() demands exactly
        ' one log line, and the site name stays North.
        Assert.Equal(0, Run("/Install /siteid:5 /sitename:South", oLog))
        Assert.Contains("The database " & strDatabase & " is installed already.", oLog.Single())
        Assert.Equal("North", CStr(QueryValue("SELECT SiteName FROM SiteInfo")))
    End Sub

    <Fact>
    Public Sub InstallIntoADatabaseThatExistsAlreadyKeepsItOnUnInstall()
        ResetConfig()
        Dim strDatabase As String = "Cli" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' With Pooling=false, disposing the connection ends its server session instead of
        ' returning it to a pool.
        Using oMaster As New SqlClient.SqlConnection("Data Source=" & ServerName & ";Initial Catalog=master;User ID=" & User & ";Password=" & Password & ";Pooling=false")
            oMaster.Open()
            Using oCommand As New SqlClient.SqlCommand("CREATE DATABASE " & strDatabase, oMaster)
                oCommand.ExecuteNonQuery()
            End Using
        End Using
        Dim oConfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()
        oConfig.SetDbmsSqlServer(ServerName, strDatabase, True, User, Password)
        oConfig.IsDatabaseInstalled = False

        ' The create is refused (4015), so the schema goes into the existing database.
        Assert.Equal(0, Run("/Install"))
        Assert.False(GetIDorvolinConfig().IsCreatedDatabase)
        Assert.Equal(1, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))

        ' The program did not create this database, so /UnInstall clears IsDatabaseInstalled but
        ' leaves the .mdf file in place.
        Assert.Equal(0, Run("/UnInstall"))
        Assert.False(GetIDorvolinConfig().IsDatabaseInstalled)
        Assert.True(File.Exists(Path.Combine(ServerPath, "Data", strDatabase & ".mdf")))
    End Sub

    <Fact>
    Public Sub UnInstallDropsTheDatabaseTheProgramCreated()
        Dim strDatabase As String = InstallDatabase()
        Assert.Equal(0, Run("/UnInstall"))
        Assert.False(GetIDorvolinConfig().IsDatabaseInstalled)
        ' Unlike the test above, the database that the program created is dropped, and its .mdf
        ' file is gone.
        Assert.False(File.Exists(Path.Combine(ServerPath, "Data", strDatabase & ".mdf")))

        Dim oLog As New List(Of String)
        ' A second /UnInstall with nothing installed still exits 0 and writes exactly one log
        ' line.
        Assert.Equal(0, Run("/UnInstall", oLog))
        Assert.Contains("No database is installed.", oLog.Single())
    End Sub

    <Fact>
    Public Sub UnpatchAllTakesBothDatabasesBackToTheFirstSchemaLevel()
        ConfigureSharedDatabase()
        ' Starting at the current level gives /unpatchAll every level to remove. Afterwards
        ' ServicePack is 0, and the column and the statistics procedures are gone.
        SetSchemaLevel(Galtarix.IKdoLib.KdoDatabaseRtc.CurrentServicePack)
        Assert.Equal(0, Run("/unpatchAll"))
        Assert.Equal(0, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))
        Assert.False(HasColumn("KGlobal", "USGCBCompliant"))
        Assert.Equal(0, ProcedureCount())
    End Sub

    <Fact>
    Public Sub PatchBacksUpAndRegeneratesTheSchemaFilesPatchesTheDatabasesAndNamesTheServer()
        ConfigureSharedDatabase()
        ' Starting at level 0 gives /patch work to do. The rest of the setup supplies an old
        ' System.txt to back up, no ACConfig.xml, and a template file under a LocalPath set just
        ' for this run.
        SetSchemaLevel(Galtarix.IKdoLib.DorvolinServicePackNum.DorvolinServicePack0)
        Dim strSchema As String = Path.Combine(ServerPath, "Schema")
        Directory.CreateDirectory(strSchema)
        File.WriteAllText(Path.Combine(strSchema, "System.txt"), "old")
        DeleteFile(Path.Combine(ServerPath, "Config", "ACConfig.xml"))
        Dim strLocal As String = Path.Combine(Path.GetDirectoryName(ServerPath), "Local")
        Directory.CreateDirectory(strLocal)
        File.WriteAllText(Path.Combine(strLocal, "PubTypeTemplate.mdb"), "")
        ' LocalPath is saved here and restored in the Finally even if the run's assert fails, so
        ' later tests see the machine's own setting.
        Dim strOldLocal As String = AscentInfo.GetRegistrySetting("LocalPath")
        AscentInfo.SetRegistrySetting("LocalPath", strLocal)
        Try
            Assert.Equal(0, Run("/patch /server"))
        Finally
            AscentInfo.SetRegistrySetting("LocalPath", strOldLocal)
        End Try
        Assert.Equal(1, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))
        Assert.True(HasColumn("KGlobal", "USGCBCompliant"))
        ' After patching, ProcedureCount gives 7; at level 0 it gives 0.
        Assert.Equal(7, ProcedureCount())
        Assert.Equal("old", File.ReadAllText(Path.Combine(strSchema, "Backup", "System.txt")))
        Assert.Contains("TABLE_NAME: KGlobal", File.ReadAllLines(Path.Combine(strSchema, "System.txt")))
        Assert.Contains("SPECIFIC_NAME: procCountStatsRecords", File.ReadAllLines(Path.Combine(strSchema, "Statistics.txt")))
        ' With /server, the machine's name is written as the Server Name in the ACConfig.xml that
        ' was deleted before the run.
        Assert.Equal(Environment.MachineName, XDocument.Load(Path.Combine(ServerPath, "Config", "ACConfig.xml")).Root.Element("Server").Attribute("Name").Value)
        Assert.False(File.Exists(Path.Combine(strLocal, "PubTypeTemplate.mdb")))
    End Sub

    <Fact>
    Public Sub PatchWithPatchDBZeroWritesTheScriptOnceAndLeavesTheDatabases()
        ConfigureSharedDatabase()
        SetSchemaLevel(Galtarix.IKdoLib.DorvolinServicePackNum.DorvolinServicePack0)
        ' The script goes to the temp folder. The earlier file written here must end up as
        ' PatchDB.sql.bak.
        Dim strScript As String = Path.Combine(Path.GetTempPath(), "PatchDB.sql")
        File.WriteAllText(strScript, "earlier")
        Using oKey As RegistryKey = InstallKey()
            ' With PatchDB set to "0", the run must remove the value, leave ServicePack at 0 and
            ' write the script instead.
            oKey.SetValue("PatchDB", "0")
        End Using
        Assert.Equal(0, Run("/patch"))
        Using oKey As RegistryKey = InstallKey()
            Assert.Null(oKey.GetValue("PatchDB"))
        End Using
        Assert.Equal(0, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))
        Assert.Equal("earlier", File.ReadAllText(strScript & ".bak"))
        Dim strText As String = File.ReadAllText(strScript)
        ' Each procedure begins a batch, the first one too.
        Assert.Matches("USE \w+\r?\nGO\r?\nCREATE PROCEDURE procCountStatsRecords", strText)
        Assert.Contains("ALTER TABLE KGlobal ADD USGCBCompliant INT NULL", strText)
        ' The script records the new level in the same UPDATE that sets the column.
        Assert.Contains("UPDATE KGlobal SET USGCBCompliant = 0, ServicePack = 1", strText)
    End Sub

    <Fact>
    Public Sub PatchOnAWorkstationCopiesTheServerNameOfACConfigIntoTheRegistry()
        ConfigureSharedDatabase()
        ' Starting at the current level leaves /workstation nothing to change in the database,
        ' which the column check confirms.
        SetSchemaLevel(Galtarix.IKdoLib.KdoDatabaseRtc.CurrentServicePack)
        Dim strACConfig As String = Path.Combine(ServerPath, "Config", "ACConfig.xml")
        Directory.CreateDirectory(Path.GetDirectoryName(strACConfig))
        ' This is a minimal ACConfig.xml whose Server Name, SRV42, the run must copy into the
        ' registry. The registry value and the file are both put back in the Finally.
        File.WriteAllText(strACConfig, "<ACConfig><Server Name=""SRV42"" /></ACConfig>")
        Dim strOldName As String = AscentInfo.GetRegistrySetting("ServerName", False)
        Try
            Assert.Equal(0, Run("/patch /workstation"))
            Assert.Equal("SRV42", AscentInfo.GetRegistrySetting("ServerName", False))
            ' The databases stay as they are.
            Assert.True(HasColumn("KGlobal", "USGCBCompliant"))
        Finally
            AscentInfo.SetRegistrySetting("ServerName", strOldName, False)
            DeleteFile(strACConfig)
        End Try
    End Sub

    <Fact>
    Public Sub CleanupStatsDataRemovesTheStatisticsOlderThanTheDaysOrSevenDays()
        ConfigureSharedDatabase()
        SetSchemaLevel(Galtarix.IKdoLib.KdoDatabaseRtc.CurrentServicePack)
        Execute("DELETE FROM StatsBatch")
        ' Three batches are inserted, dated 30, 10 and 2 days ago. Each is keyed by its age in
        ' ExternalBatchID, so the survivors can be told apart.
        For Each nDays As Integer In {30, 10, 2}
            Execute("INSERT INTO StatsBatch (ExternalBatchID, BatchName, BatchClassName, CreationDateTime) VALUES (" & nDays & ", 'B', 'Invoices', '" & DateTime.Now.AddDays(-nDays).ToString("yyyy-MM-dd HH:mm:ss") & "')")
        Next
        ' With 20 days, only the 30-day batch goes, leaving 2 rows.
        Assert.Equal(0, Run("/CleanupStatsData 20 /nologging /y"))
        Assert.Equal(2, CInt(QueryValue("SELECT COUNT(*) FROM StatsBatch")))

        ' A day count that is no number: the default of 7 days, without a question.
        Assert.Equal(0, Run("/CleanupStatsData abc"))
        ' The default of 7 days then removes the 10-day batch, so only ExternalBatchID 2 is left.
        Assert.Equal(2, CInt(QueryValue("SELECT ExternalBatchID FROM StatsBatch")))
        Assert.Equal(1, CInt(QueryValue("SELECT COUNT(*) FROM StatsBatch")))
    End Sub

    <Fact>
    Public Sub TryExclusiveReportsWhetherTheDatabaseIsFree()
        ConfigureSharedDatabase()
        ' While nothing holds the database, the run must return ExclusiveSuccess. The Using below
        ' keeps an exclusive open only for the second run, which must return ExclusiveInUse.
        Assert.Equal(CommandLineJobs.ExclusiveSuccess, Run("/tryexclusive"))
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.OpenExclusive()
            Assert.Equal(CommandLineJobs.ExclusiveInUse, Run("/tryexclusive"))
        End Using
    End Sub

    ''' <summary>
    ''' For example, an LCID of 1033 (&amp;H409) masked with &amp;HFF gives 9, the code the run must
    ''' return.
    ''' </summary>
    <Fact>
    Public Sub LocalizationIDIsTheExitCode()
        ' The system keeps the low byte of an exit code.
        Assert.Equal(Globalization.CultureInfo.GetCultureInfo(AscentInfo.GetCultureInfoName()).LCID And &HFF, Run("/localizationid"))
    End Sub

    <Fact>
    Public Sub DumpSchemaWritesTheSchemaFilesOfBothDatabases()
        ConfigureSharedDatabase()
        Dim strSchema As String = Path.Combine(ServerPath, "Schema")
        ' The Schema folder is removed first, so the files checked must have been written by this
        ' run.
        If Directory.Exists(strSchema) Then Directory.Delete(strSchema, True)
        Assert.Equal(0, Run("/DumpSchema"))
        Assert.Contains("TABLE_NAME: BatchCatalog", File.ReadAllLines(Path.Combine(strSchema, "System.txt")))
        Assert.Contains("TABLE_NAME: StatsBatch", File.ReadAllLines(Path.Combine(strSchema, "Statistics.txt")))
    End Sub

    <Fact>
    Public Sub RegisterODPCopiesTheClientOfTheNewestInstallationBesideTheProgram()
        Dim oLog As New List(Of String)
        ' With no ODP.NET key, the first run must exit 1 with a single log line.
        Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Oracle\ODP.NET", False)
        Assert.Equal(1, Run("/RegisterODP", oLog))
        Assert.Contains("ODP.NET is not installed.", oLog.Single())

        Dim strHome As String = Path.Combine(Path.GetDirectoryName(ServerPath), "oracle")
        Directory.CreateDirectory(Path.Combine(strHome, "odp.net", "bin", "4"))
        File.WriteAllText(Path.Combine(strHome, "odp.net", "bin", "4", "Oracle.DataAccess.dll"), "client 4")
        Dim strTarget As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Oracle.DataAccess.dll")
        ' The Oracle client stand-in beside the program is put back afterwards.
        Dim abyClient As Byte() = If(File.Exists(strTarget), File.ReadAllBytes(strTarget), Nothing)
        Try
            ' The single version key has a DllPath naming <home>\bin, while the client is written
            ' under <home>\odp.net\bin\4. The run must still find that file, as its content
            ' "client 4" shows.
            Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Oracle\ODP.NET\4.112.3.0")
                oKey.SetValue("DllPath", Path.Combine(strHome, "bin"))
            End Using
            Assert.Equal(0, Run("/RegisterODP"))
            Assert.Equal("client 4", File.ReadAllText(strTarget))
        Finally
            Registry.LocalMachine.DeleteSubKeyTree("SOFTWARE\Oracle\ODP.NET", False)
            ' The earlier file beside the program is restored, or the copied one is deleted when
            ' there was none.
            If abyClient Is Nothing Then File.Delete(strTarget) Else File.WriteAllBytes(strTarget, abyClient)
        End Try
    End Sub

    <Fact>
    Public Sub SetCustomKeyReEncryptsThePasswordWithTheNewKeyAndACConfigRecordsIt()
        ConfigureSharedDatabase()
        Dim strACConfig As String = Path.Combine(ServerPath, "Config", "ACConfig.xml")
        Dim strKeyFile As String = Path.Combine(ServerPath, "GaltarixCapture.key")
        Try
            ' A key file that is missing changes nothing.
            Dim oLog As New List(Of String)
            ' A missing key file still exits 0 with one log line. Neither ACConfig.xml nor the
            ' configured password may change.
            Assert.Equal(0, Run("/algorithm:AES /privatekey:" & Path.Combine(ServerPath, "missing.key"), oLog))
            Assert.Contains("SetCustomKey Save File", oLog.Single())
            Assert.False(File.Exists(strACConfig) AndAlso File.ReadAllText(strACConfig).Contains("PasswordEncryptionAlgorithm"))
            Assert.Equal(Password, XDocument.Load(ConfigFile).Root.Element("SqlServer").Element("Password").Value)

            Dim strNewKey As String = Path.Combine(Path.GetDirectoryName(ServerPath), "new.key")
            ' The new key is the 32 bytes 1 to 32 in Base64 plus a line feed. The copy under
            ' ServerPath must match this text exactly.
            File.WriteAllText(strNewKey, Convert.ToBase64String(Enumerable.Range(1, 32).Select(Function(i) CByte(i)).ToArray()) & vbLf)
            oLog.Clear()
            ' The algorithm is given in lower case this time, and ACConfig.xml must record it as
            ' given.
            Assert.Equal(0, Run("/algorithm:aes /privatekey:" & strNewKey, oLog))
            Assert.Contains("Password successfully updated.", oLog.Single())
            Dim oACConfig As XElement = XDocument.Load(strACConfig).Root
            Assert.Equal("aes", oACConfig.Element("PasswordEncryptionAlgorithm").Value)
            ' The initialization vector recorded in ACConfig.xml must decode to 16 bytes.
            Assert.Equal(16, Convert.FromBase64String(oACConfig.Element("PasswordInitializationVector").Value).Length)
            Assert.Equal(File.ReadAllText(strNewKey), File.ReadAllText(strKeyFile))
            ' The stored password now differs from the plain one, yet GetIDorvolinConfig still
            ' yields Password, and a query still runs against the database.
            Assert.NotEqual(Password, XDocument.Load(ConfigFile).Root.Element("SqlServer").Element("Password").Value)
            Assert.Equal(Password, GetIDorvolinConfig().SqlPassword)
            Assert.Equal(1, CInt(QueryValue("SELECT COUNT(*) FROM KGlobal")))
        Finally
            ' ACConfig.xml and the copied key are removed, so later tests start without a custom
            ' key.
            DeleteFile(strACConfig)
            File.Delete(strKeyFile)
        End Try
    End Sub

End Class

Imports Galtarix.IKdoLib
Imports Galtarix.ObroVia

''' <summary>
''' The switches that reach the main database (through CreateObject of the database classes), run
''' from the program's start against the install's database on stubs/SqlServer.
''' </summary>
Public Class DatabaseJobTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test starts from a prepared database, no
    ''' PatchDB value, version 11.0, no backup file and batch storage off, where none of the skips
    ''' tested below apply.
    ''' </summary>
    Public Sub New()
        PrepareDatabase()
        SetValue(InstallKey, "PatchDB", Nothing)
        SetValue(InstallKey, "CurrentVersion", "11.0")
        ' A new DorvolinConfig writes its setters to the shared configuration file, so these lines
        ' undo what an earlier test changed.
        Dim oConfig As New DorvolinConfig()
        oConfig.SqlServerBackupFile = ""
        oConfig.BatchStorageOption = False
    End Sub

    <Fact>
    Public Sub TryExclusive2IsZeroWhenTheDatabaseIsFreeAndOneWhileAnotherConnectionHoldsIt()
        ' 0 means the exclusive open succeeded; while this test holds its own exclusive
        ' connection, the job returns 1 and logs the lock message.
        Assert.Equal(0, Run("/TryExclusive2"))
        Using oDb As New KdoDatabase
            oDb.OpenExclusive()
            Assert.Equal(1, Run("/TryExclusive2 /logfile:" & LogFile))
        End Using
        Assert.Contains("The database is locked by another application.", File.ReadAllText(LogFile))
    End Sub

    <Fact>
    Public Sub TryExclusiveIsZeroWhenTheDatabaseIsFreeAndOneWhileAnotherConnectionHoldsIt()
        Assert.Equal(0, Run("/TryExclusive"))
        Using oDb As New KdoDatabase
            oDb.OpenExclusive()
            ' A leading dash is accepted in place of the slash.
            Assert.Equal(1, Run("-TryExclusive"))
        End Using
    End Sub

    <Fact>
    Public Sub PatchDBZeroAndABackupFileSkipTheCheck()
        Using oDb As New KdoDatabase
            oDb.OpenExclusive()
            ' With PatchDB "0" in the install key, both jobs return 0 even while the database is
            ' held exclusively.
            SetValue(InstallKey, "PatchDB", "0")
            Assert.Equal(0, Run("/TryExclusive2"))
            Assert.Equal(0, Run("/TryExclusive"))
            SetValue(InstallKey, "PatchDB", "1")
            Dim oConfig As New DorvolinConfig()
            ' With PatchDB back at 1, a configured backup file also skips the check; clearing it
            ' brings the failure back.
            oConfig.SqlServerBackupFile = Path.Combine(Root, "Capture.bak")
            Assert.Equal(0, Run("/TryExclusive2"))
            Assert.Equal(0, Run("/TryExclusive"))
            oConfig.SqlServerBackupFile = ""
            Assert.Equal(1, Run("/TryExclusive2"))
        End Using
    End Sub

    <Fact>
    Public Sub RemoteSiteBatchCountCheckIsTheBatchCountOfARemoteSite()
        Using oDb As New KdoDatabaseRtc
            oDb.Open()
            oDb.Execute("DELETE FROM BatchCatalog", False)
            For nBatch As Integer = 1 To 2
                ' Two batches in the catalog, so the job's exit code of 2 below is the batch
                ' count.
                oDb.Execute("INSERT INTO BatchCatalog (ExternalBatchID, BatchName, BatchDefID, ClassName, ProcessID, State) VALUES (" & nBatch & ", 'B" & nBatch & "', 1, 'Invoices', 1, 1)", False)
            Next
        End Using
        ' WriteACConfig("1") makes the install a remote site; the Finally sets it back so that
        ' later tests are not remote sites.
        WriteACConfig("1")
        Try
            Assert.Equal(2, Run("/RemoteSiteBatchCountCheck"))
            ' Batches stored in the database (SQL-Server from version 8 on) need no check.
            Dim oConfig As New DorvolinConfig()
            oConfig.BatchStorageOption = True
            Assert.Equal(0, Run("/RemoteSiteBatchCountCheck"))
            ' Before version 8 every remote site is checked.
            SetValue(InstallKey, "CurrentVersion", "7.5")
            Assert.Equal(2, Run("/RemoteSiteBatchCountCheck"))
        Finally
            WriteACConfig("0")
        End Try
        ' Outside a remote site the job returns 0 even though the two batches are still there.
        Assert.Equal(0, Run("/RemoteSiteBatchCountCheck"))
    End Sub

    <Fact>
    Public Sub RemoteSiteBatchCountCheckIsMinusOneWhenTheDatabaseCannotBeReached()
        Dim oConfig As New DorvolinConfig()
        Dim strServer As String = oConfig.SqlServerInstance
        WriteACConfig("1")
        ' Points the configuration at port 1 on the loopback address, where the job cannot
        ' connect.
        oConfig.SetDbmsSqlServer("127.0.0.1,1", "Capture", True, "sa", "StandIn#1")
        Try
            ' The job's -1 shows as 255 because this system keeps only the low eight bits of a
            ' process exit status.
            Assert.Equal(255, Run("/RemoteSiteBatchCountCheck /logfile:" & LogFile))
        Finally
            ' The original server is put back in Finally so that later tests reach the database
            ' again.
            oConfig.SetDbmsSqlServer(strServer, "Capture", True, "sa", "StandIn#1")
            WriteACConfig("0")
        End Try
        Assert.Contains("RemoteSiteBatchCheck Error", File.ReadAllText(LogFile))
    End Sub
End Class

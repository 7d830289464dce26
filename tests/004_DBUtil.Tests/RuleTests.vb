''' <summary>
''' The rules that the jobs rest on: the INI writer of the site change, the database name check of
''' the install and the batches-in-progress check before a move.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub WritePrivateProfileStringReplacesTheKeyOfItsSectionAndAddsWhatIsMissing()
        Dim strFile As String = Path.Combine(ServerPath, "install.ini")
        File.WriteAllLines(strFile, New String() {"[Other]", "SiteName=Keep", "[InstallType]", "SiteName=Old", "Type=Server"})
        WritePrivateProfileString("InstallType", "sitename", "New", strFile)
        WritePrivateProfileString("InstallType", "SiteGUID", "{1}", strFile)
        WritePrivateProfileString("Site", "SiteNumber", "4", strFile)
        Assert.Equal(New String() {"[Other]", "SiteName=Keep", "[InstallType]", "sitename=New", "Type=Server", "SiteGUID={1}", "[Site]", "SiteNumber=4"}, File.ReadAllLines(strFile))
    End Sub

    <Theory>
    <InlineData("Capture", True)>
    <InlineData("_db", True)>
    <InlineData("2db", False)>
    <InlineData("my db", False)>
    <InlineData("", False)>
    Public Sub DatabaseNamesStartWithALetterOrUnderscoreAndHoldNoSpace(ByVal strName As String, ByVal bValid As Boolean)
        Assert.Equal(bValid, IsValidDatabaseName(strName))
    End Sub

    <Fact>
    Public Sub BatchesInProgressStopAMoveOnlyWhereTheBatchDataMoves()
        InstallDatabase()
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Open()
            oDb.Execute("INSERT INTO BatchCatalog (ExternalBatchID, BatchName, BatchDefID, ClassName, ProcessID, State) VALUES (1, 'Busy', 1, 'Invoices', 3, 4)", False)
        End Using
        Using oAnswer As New DialogAnswerer
            ' SQL Server without the batch storage option keeps the batch data where it is.
            GetIDorvolinConfig().BatchStorageOption = False
            Assert.True(CheckBatchesInProgress(GetIDorvolinConfig(), False))
            Assert.Empty(oAnswer.Messages)
            Assert.False(CheckBatchesInProgress(GetIDorvolinConfig(), True))
            Assert.Equal(DBUtil.My.Resources.Resources.InProgressBatchesInSql, oAnswer.Messages.Single())
        End Using
    End Sub

End Class

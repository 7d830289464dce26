Imports Galtarix.IObroVia

''' <summary>
''' The command-line jobs on Oracle and DB2, through their stand-ins (stubs/Oracle.DataAccess and
''' stubs/IBM.Data.DB2, whose databases are the files of the tests' data folder): the install into the
''' existing database, the statistics cleanup through the procedures, and the way back and forth
''' between the schema levels with the schema files, each in the form that the system takes.
''' </summary>
Public Class OtherDatabaseSystemsTests

    <Theory>
    <InlineData("Oracle")>
    <InlineData("IBM-DB2")>
    Public Sub InstallCleanupUnpatchAndPatchRunOnTheExistingDatabase(ByVal strDbms As String)
        Dim strData As String = Path.Combine(ServerPath, "Data")
        Directory.CreateDirectory(strData)
        Environment.SetEnvironmentVariable("STANDIN_DATA_DIR", strData)
        Dim strDatabase As String = "Other" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ResetConfig()
        If strDbms = "Oracle" Then
            GetIDorvolinConfig().SetDbmsOracle(strDatabase, "capture", "secret")
        Else
            GetIDorvolinConfig().SetDbmsIbmDb2("db2host:50000", strDatabase, "capture", "secret")
        End If

        ' Before the database exists the install fails, and the configuration does not count it as installed.
        Assert.Equal(1, CommandLineTests.Run("/Install /siteid:3 /sitename:East"))
        Assert.False(GetIDorvolinConfig().IsDatabaseInstalled)

        File.WriteAllBytes(Path.Combine(strData, strDatabase & ".mdf"), New Byte() {})
        Assert.Equal(0, CommandLineTests.Run("/Install /siteid:3 /sitename:East"))
        Assert.True(GetIDorvolinConfig().IsDatabaseInstalled)
        Assert.False(GetIDorvolinConfig().IsCreatedDatabase)
        Assert.Equal("East", CStr(QueryValue("SELECT SiteName FROM SiteInfo")))
        Assert.Equal(1, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))

        For Each nDays As Integer In {30, 2}
            Execute("INSERT INTO StatsBatch (ExternalBatchID, BatchName, BatchClassName, CreationDateTime) VALUES (" & nDays & ", 'B', 'Invoices', '" & DateTime.Now.AddDays(-nDays).ToString("yyyy-MM-dd HH:mm:ss") & "')")
        Next
        Assert.Equal(0, CommandLineTests.Run("/CleanupStatsData 20 /nologging /y"))
        Assert.Equal(2, CInt(QueryValue("SELECT ExternalBatchID FROM StatsBatch")))

        ' Level 0 has no cleanup procedures; the patch brings them back.
        Assert.Equal(0, CommandLineTests.Run("/unpatchAll"))
        Assert.Equal(0, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))
        Assert.Equal(1, CommandLineTests.Run("/CleanupStatsData 1 /nologging /y"))
        Assert.Equal(0, CommandLineTests.Run("/patch"))
        Assert.Equal(1, CInt(QueryValue("SELECT ServicePack FROM KGlobal")))
        Assert.Contains("specific_name: procCountStatsRecords", File.ReadAllLines(Path.Combine(ServerPath, "Schema", "Statistics.txt")), StringComparer.OrdinalIgnoreCase)
        Assert.Equal(0, CommandLineTests.Run("/CleanupStatsData 1 /nologging /y"))
        Assert.Equal(0, CInt(QueryValue("SELECT COUNT(*) FROM StatsBatch")))
    End Sub

End Class

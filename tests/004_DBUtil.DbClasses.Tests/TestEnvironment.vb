Imports System.IO
Imports System.Xml.Linq
Imports Galtarix.IKdoLib
Imports Galtarix.RENLETEC.Configuration
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A capture database made by the program's own path (KdoDatabaseRtc.Create, InitDefaultValues) on
''' the servers of TestServers (tests/004_DBUtil.Tests/TestServers.vb).
''' </summary>
Friend Module TestEnvironment

    Friend Function UniqueName(ByVal strPrefix As String) As String
        Return strPrefix & Guid.NewGuid().ToString("N").Substring(0, 8)
    End Function

    ''' <summary>
    ''' Writes a configuration whose main database (SQL Server) is strDatabase, with the product's
    ''' own instance on the second server, and creates the database with the schema and its
    ''' defaults as the database tab does.
    ''' </summary>
    Friend Function CreateCaptureDatabase(Optional ByVal bUSGCBCompliant As Boolean = False) As String
        Dim strDatabase As String = UniqueName("Capture")
        WriteConfig(strDatabase)
        Using oRtc As New KdoDatabaseRtc()
            oRtc.USGCBPasswordCompliant = bUSGCBCompliant
            oRtc.Create()
            oRtc.OpenAdmin()
            oRtc.InitDefaultValues()
        End Using
        Return strDatabase
    End Function

    Friend Sub WriteConfig(ByVal strDatabase As String)
        Dim strConfig As String = Path.Combine(ServerPath, Galtarix.ObroVia.DorvolinConfig.ConfigFileName)
        Dim oRoot As New XElement("DorvolinConfig",
            New XElement("Database", New XElement("DBMS", "SQL-Server")),
            New XElement("SqlServer", New XElement("Server", ServerName), New XElement("StandardInstance", StandardName), New XElement("Database", strDatabase),
                New XElement("Authentication", "SqlServer"), New XElement("UserID", User), New XElement("Password", Password)))
        File.WriteAllText(strConfig, oRoot.ToString())
        File.SetLastWriteTime(strConfig, DateTime.Now.AddSeconds(1))
    End Sub

    ''' <summary>
    ''' Two batches of the batch class Invoices (document classes Invoice and Credit note with one
    ''' release setup each) in the catalog, and statistics for both.
    ''' </summary>
    Friend Sub AddBatches()
        Using oDb As New KdoDatabase()
            oDb.Open()
            oDb.ExecuteParameters("INSERT INTO BatchDef (BatchDefID, Name, Deleted, LastPublished) VALUES (1, @p0, 0, @p1)", "Invoices", "2026-01-01")
            oDb.ExecuteParameters("INSERT INTO DocumentDef (DocumentDefID, BatchDefID, Name) VALUES (1, 1, @p0)", "Invoice")
            oDb.ExecuteParameters("INSERT INTO DocumentDef (DocumentDefID, BatchDefID, Name) VALUES (2, 1, @p0)", "Credit note")
            oDb.ExecuteParameters("INSERT INTO ReleaseSetup (ReleaseSetupID, DocumentDefID, ConnectString, ReleaseDir, TextFileDir, PDFDir) VALUES (1, 1, @p0, @p1, @p2, @p3)", "DSN=Invoices", "C:\Release\Img", "C:\Release\Txt", "C:\Release\Pdf")
            oDb.ExecuteParameters("INSERT INTO ReleaseSetup (ReleaseSetupID, DocumentDefID, ConnectString, ReleaseDir, TextFileDir, PDFDir) VALUES (2, 2, @p0, @p1, @p2, @p3)", "DSN=Credits", "", "", "")
            oDb.ExecuteParameters("INSERT INTO BatchCatalog (ExternalBatchID, BatchName, BatchDefID, ClassName, ProcessID, State, RelVersion) VALUES (1, @p0, 1, @p1, 2, 2, 1)", "Batch A", "Invoices")
            oDb.ExecuteParameters("INSERT INTO BatchCatalog (ExternalBatchID, BatchName, BatchDefID, ClassName, ProcessID, State, RelVersion) VALUES (2, @p0, 1, @p1, 3, 8, 1)", "Batch B", "Invoices")
            For nBatch As Integer = 1 To 2
                oDb.ExecuteParameters("INSERT INTO StatsModuleLaunch (ModuleLaunchID, ModuleName, StartDateTime) VALUES (@p0, @p1, @p2)", "ML" & nBatch, "Scan", New DateTime(2026, 1, nBatch))
                oDb.ExecuteParameters("INSERT INTO StatsBatch (ExternalBatchID, BatchName, CreationDateTime) VALUES (@p0, @p1, @p2)", nBatch, "Batch " & nBatch, New DateTime(2026, 1, nBatch))
                oDb.ExecuteParameters("INSERT INTO StatsBatchModule (BatchModuleID, ExternalBatchID, ModuleLaunchID, StartDateTime) VALUES (@p0, @p1, @p2, @p3)", "BM" & nBatch, nBatch, "ML" & nBatch, New DateTime(2026, 1, nBatch))
                oDb.ExecuteParameters("INSERT INTO StatsFormType (FormTypeEntryID, BatchModuleID, FormTypeName, EntryDateTime) VALUES (@p0, @p1, @p2, @p3)", "FT" & nBatch, "BM" & nBatch, "Invoice", New DateTime(2026, 1, nBatch))
            Next
        End Using
    End Sub

    Friend Function Count(ByVal oDb As KdoDatabase, ByVal strTable As String) As Integer
        Return oDb.OpenRecordset("SELECT COUNT(*) FROM " & strTable).FieldValueLong(0)
    End Function

    Friend Function CountIn(ByVal strTable As String) As Integer
        Using oDb As New KdoDatabase()
            oDb.Open()
            Return Count(oDb, strTable)
        End Using
    End Function

End Module

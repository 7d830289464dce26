Imports System.Runtime.InteropServices
Imports Galtarix.IKdoLib
Imports Xunit

''' <summary>
''' Creating the capture database, its recordsets and commands, and the batch catalog client.
''' </summary>
Public Class DatabaseTests

    <Fact>
    Public Sub Create_InstallsTheSchemaAndDefaults_AndASecondCreateIsRefused()
        Dim strDatabase As String = CreateCaptureDatabase(True)
        Using oDb As New KdoDatabaseRtc()
            Assert.True(oDb.IsUSGCBCompliant)
            oDb.Open()
            Assert.Equal(strDatabase, oDb.Name)
            Assert.Equal(1, Count(oDb, "KGlobal"))
            Assert.Equal(1, Count(oDb, "SiteInfo"))
            Assert.Equal(7, Count(oDb, "Process"))
            Assert.Equal(DorvolinServicePackNum.DorvolinServicePack1, oDb.ServicePack)
            ' The defaults are written once only.
            oDb.InitDefaultValues()
            Assert.Equal(7, Count(oDb, "Process"))
        End Using

        ' The installer then exports the catalog for the remote sites.
        Using oConverter As New Galtarix.DBCopy.AcisDbXmlConverter()
            oConverter.SimpleExportCatalogToXml()
        End Using
        Dim oExported As New System.Data.DataSet()
        oExported.ReadXml(Galtarix.DBCopy.AcisDbXmlConverter.CatalogFile)
        Assert.Equal(7, oExported.Tables("Process").Rows.Count)
        Assert.Equal("dbutil.exe", oExported.Tables("Process").Select("ProcessID = '6'")(0)("UniqueID"))

        Dim oRefused As COMException = Assert.Throws(Of COMException)(Sub()
                                                                            Using oAgain As New KdoDatabaseRtc()
                                                                                oAgain.Create()
                                                                            End Using
                                                                        End Sub)
        Assert.Equal(KdoErrors.DatabaseExists, oRefused.ErrorCode And &HFFFF)
    End Sub

    <Fact>
    Public Sub Recordset_ReadsInsertsAndFormats_AndRefusesWhatItCannot()
        CreateCaptureDatabase()
        Using oDb As New KdoDatabaseRtc()
            oDb.Open()
            Dim oInsert As KdoRecordset = oDb.OpenTableForInsert("BatchDef")
            For Each strName As String In {"Invoices", "O'Brien claims"}
                oInsert.AddNew()
                oInsert.FieldValue("BatchDefID") = Count(oDb, "BatchDef") + 1
                oInsert.FieldValue("Name") = strName
                oInsert.Update()
            Next
            Dim oRs As KdoRecordset = oDb.OpenBufferedTable("BatchDef")
            Assert.Equal(2, oRs.RowCount)
            oRs.MoveNext()
            Assert.Equal("O'Brien claims", oRs.FieldValueString("Name"))
            Assert.Equal(0, oRs.FieldValueLong("Deleted"))
            Assert.Equal(1, oDb.OpenRecordset("SELECT COUNT(*) FROM BatchDef WHERE Name = " & oDb.FormatValue("BatchDef", "Name", oRs.FieldValue("Name"))).FieldValueLong(0))
            oRs.MoveNext()
            Assert.True(oRs.EOF)
            Assert.Throws(Of COMException)(Function() oRs.FieldValue("Name"))

            Dim oTable As DorvolinTable = oDb.Schema.Table("ProfileRight")
            Assert.Equal(3, oTable.FieldCount)
            Assert.Equal(3, oTable.PrimaryKeyConstraint.FieldCount)
            Assert.Equal("RightTableType", oTable.PrimaryKeyConstraint.Field(1))

            ' A read recordset takes no new rows, and Update needs AddNew.
            Assert.Throws(Of COMException)(Sub() oDb.OpenRecordset("SELECT * FROM BatchDef").AddNew())
            Assert.Throws(Of COMException)(Sub() oDb.OpenTableForInsert("BatchDef").Update())
            oDb.Close()
            Dim oClosed As COMException = Assert.Throws(Of COMException)(Function() oDb.OpenRecordset("SELECT * FROM KGlobal"))
            Assert.Equal(KdoErrors.NotOpen, oClosed.ErrorCode And &HFFFF)
        End Using
    End Sub

    <Fact>
    Public Sub StatsProcedures_CountAndDeleteThroughADate_AndDeleteAll()
        CreateCaptureDatabase()
        AddBatches()
        Dim oDb As IKdoDatabase = New KdoDatabase()
        oDb.ActivatePassword = "<ACTIVATE_PASSWORD>"
        oDb.OpenStatsDB()
        Dim oCount As KdoCommand = oDb.GetNewCommand("procCountStatsRecords", CommandType.Auto)
        oCount.AddParameter("ThruDate", New DateTime(2026, 1, 1), 0, ParameterType.Unknown)
        Assert.Equal(4, oCount.OpenRecordset().get_FieldValueLong(0))

        Dim oDelete As KdoCommand = oDb.GetNewCommand("procDeleteStatsBatch", CommandType.KDO_CMD_STOREDPROCEDURE)
        oDelete.AddParameter("ThruDate", New DateTime(2026, 1, 5), 0, ParameterType.Unknown)
        oDelete.AddParameter("RowDelete", 1, 0, ParameterType.Unknown)
        Dim oDeleted As KdoParameter = oDelete.AddParameter("DeletedRows", 0, 0, ParameterType.KDOPRM_TYPE_LONG)
        oDelete.Execute(False)
        Assert.Equal(1, CInt(oDeleted.Value))
        Assert.Equal(1, Count(CType(oDb, KdoDatabase), "StatsBatch"))

        oDb.GetNewCommand("procDeleteAllStats", CommandType.KDO_CMD_STOREDPROCEDURE).Execute(False)
        For Each strTable As String In KdoDatabaseRtc.StatsTables
            Assert.Equal(0, Count(CType(oDb, KdoDatabase), strTable))
        Next
        oDb.Close()
    End Sub

    <Fact>
    Public Sub AuditRecords_GoToTheStatisticsDatabase_AndTheTrackingSettingIsRead()
        CreateCaptureDatabase()
        Using oClient As New BCDBCom.BatchCatDBClient()
            Assert.Throws(Of COMException)(Function() oClient.GetBatchCount())
            oClient.OpenDatabase()
            Assert.False(oClient.IsUserTrackingEnabled())
            Dim oStats As New KdoDatabase()
            oStats.OpenStatsDB()
            oStats.StatsAuditDB = True
            oClient.SetDatabase(CObj(oStats))
            oClient.InsertActionAudit(New BCDBCom.ActionAuditRecord With {.ActionKey = 3, .ActionDateTime = New DateTime(2026, 2, 1), .UserID = "Admin", .SiteID = 1, .Param1 = "Invoices"})
        End Using
        Using oDb As New KdoDatabase()
            oDb.OpenStatsDB()
            Dim oRs As KdoRecordset = oDb.OpenRecordset("SELECT ActionKey, UserID, Param1 FROM StatsAdministrative")
            Assert.Equal(1, oRs.RowCount)
            Assert.Equal(3, oRs.FieldValueLong("ActionKey"))
            Assert.Equal("Invoices", oRs.FieldValueString("Param1"))
        End Using
    End Sub

    <Fact>
    Public Sub BatchCatalog_CountsListsAndHandsOutTheNextIds()
        CreateCaptureDatabase()
        Using oEmpty As New BatchCatDbClientRtc(True)
            Assert.Equal(0, oEmpty.GetBatchCount())
        End Using
        AddBatches()
        Using oCatalog As New BatchCatDbClientRtc()
            Assert.Equal(2, oCatalog.GetBatchCount())
            Dim oRows As New List(Of BCDBCom.BatchCatalogRow)
            For Each oRow As BCDBCom.BatchCatalogRow In oCatalog.GetBatches()
                oRows.Add(oRow)
            Next
            Assert.Equal({"Batch A", "Batch B"}, oRows.Select(Function(o) o.BatchName).ToArray())
            Assert.Equal({2, 8}, oRows.Select(Function(o) o.State).ToArray())
            Assert.Equal("Validation", oCatalog.GetProcessName(oRows(1).ProcessID))
            Assert.Equal("", oCatalog.GetProcessName(99))

            oCatalog.UpdateNextExternalBatchID(500)
            Assert.Equal(500, oCatalog.RetrieveNextExternalBatchID())
            Assert.Equal(501, oCatalog.RetrieveNextExternalBatchID())
            oCatalog.UpdateNextSequenceNumber(77)
        End Using
        Using oDb As New KdoDatabase()
            oDb.Open()
            Assert.Equal(77, oDb.OpenRecordset("SELECT NextSequenceNumber FROM KGlobal").FieldValueLong(0))
        End Using
    End Sub

End Class

''' <summary>
''' The rules that the jobs rest on: the database name check of the install, the batches-in-progress
''' check before a move, the rollback of a cancelled move and the lock of a batch.
''' </summary>
Public Class RuleTests

    <Theory>
    <InlineData("Capture", True)>
    <InlineData("_db", True)>
    <InlineData("2db", False)>
    <InlineData("my db", False)>
    Public Sub DatabaseNamesStartWithALetterOrUnderscoreAndHoldNoSpace(ByVal strName As String, ByVal bValid As Boolean)
        ' Traced: "2db" fails on its leading digit and "my db" on its space, while "_db" passes
        ' because an underscore may come first.
        Assert.Equal(bValid, IsValidDatabaseName(strName))
    End Sub

    <Fact>
    Public Sub BatchesInProgressStopAMoveOnlyWhereTheBatchDataMoves()
        InstallDatabase()
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Open()
            ' This row gives the database the one batch that the checks below find in progress.
            oDb.Execute("INSERT INTO BatchCatalog (ExternalBatchID, BatchName, BatchDefID, ClassName, ProcessID, State) VALUES (1, 'Busy', 1, 'Invoices', 3, 4)", False)
        End Using
        Using oAnswer As New DialogAnswerer
            ' SQL Server without the batch storage option keeps the batch data where it is.
            GetIDorvolinConfig().BatchStorageOption = False
            ' With batch storage off, a check that does not move the batch data passes and shows
            ' no message.
            Assert.True(CheckBatchesInProgress(GetIDorvolinConfig(), False))
            Assert.Empty(oAnswer.Messages)
            ' When the batch data moves, the same batch stops the move, and the only message shown
            ' is the in-progress text for SQL Server.
            Assert.False(CheckBatchesInProgress(GetIDorvolinConfig(), True))
            Assert.Equal(DBUtil.My.Resources.Resources.InProgressBatchesInSql, oAnswer.Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub ACancelledMoveRollsBackWhatItCopiedAndKeepsTheConfiguration()
        Dim strDatabase As String = InstallDatabase()
        AddStandardInstance()
        Dim oMove As New Galtarix.DBCopy.DatabaseMove()
        ' The handler cancels on the first status message naming BatchCatalog, so part of the copy
        ' has already run when the move stops.
        AddHandler oMove.Status, AddressOf CancelAtTheBatchCatalog
        Dim oTransaction As New Galtarix.IKdoLib.KdoMoveTransaction()
        oTransaction.InitializeACSystem()
        Dim oCanceled As Runtime.InteropServices.COMException = Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() oMove.Move(oTransaction))
        ' The low 16 bits of the HRESULT in ErrorCode carry the error code, so masking with &HFFFF
        ' compares it with UserCanceled whatever the facility and severity bits are.
        Assert.Equal(Galtarix.IKdoLib.KdoErrors.UserCanceled, oCanceled.ErrorCode And &HFFFF)
        ' After the cancel the configuration is still not set to the product's own instance and
        ' still names the original server.
        Assert.False(GetIDorvolinConfig().IsAscentCaptureInstance)
        Assert.Equal(ServerName, GetIDorvolinConfig().DatabaseServer)
        ' The target keeps its schema and none of the rows copied before the cancel.
        Dim oTarget As New Galtarix.IKdoLib.KdoMoveTransaction()
        ' Opens the move's target, the product's own instance with its fixed login, to count what
        ' the rollback left behind.
        oTarget.InitializeExistingSqlServer(StandardName, strDatabase, True, User, MsdePassword)
        Using oDb As Galtarix.IKdoLib.KdoDatabase = oTarget.OpenTarget()
            Assert.Equal(0, oDb.OpenRecordset("SELECT COUNT(*) FROM KGlobal").FieldValueLong(0))
        End Using
    End Sub

    Private Shared Sub CancelAtTheBatchCatalog(ByVal strMsg As String, ByRef bCancel As Boolean)
        ' ByRef hands the decision back to the move; every other status message leaves bCancel
        ' False, so the move goes on.
        bCancel = strMsg.Contains("BatchCatalog")
    End Sub

    <Fact>
    Public Sub ABatchLockedByOneSessionIsRefusedToAnother()
        InstallDatabase()
        JobTests.AddBatch(2, "Tuesday", 2)
        Dim oSession As Galtarix.AbsDB.AbsOpsSession = Galtarix.AbsDB.AbsLogin.OpenOpsSession(0)
        Dim oOther As Galtarix.AbsDB.AbsOpsSession = Galtarix.AbsDB.AbsLogin.OpenOpsSession(0)
        Try
            Dim oBatch As Galtarix.AbsDB.AbsBatch = oSession.LockBatch(oSession.GetBatchInfo(2), 8)
            ' While the first session holds the lock, the second session's lock of the same batch
            ' throws, and the code is compared on its low 16 bits as above.
            Dim oLocked As Runtime.InteropServices.COMException = Assert.Throws(Of Runtime.InteropServices.COMException)(Function() oOther.LockBatch(oOther.GetBatchInfo(2), 8))
            Assert.Equal(Galtarix.IKdoLib.KdoErrors.Locked, oLocked.ErrorCode And &HFFFF)
            oSession.UnlockBatch(oBatch)
            ' Once the first session unlocks, the other session can lock and unlock the batch, so
            ' the refusal came from the held lock alone.
            oOther.UnlockBatch(oOther.LockBatch(oOther.GetBatchInfo(2), 8))
        Finally
            ' Both sessions close their batch catalog connections even when an assertion above
            ' fails.
            oOther.CloseBatchCatDb()
            oSession.CloseBatchCatDb()
        End Try
    End Sub

End Class

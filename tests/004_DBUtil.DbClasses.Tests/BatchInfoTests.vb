Imports System.Runtime.InteropServices
Imports Galtarix.AbsDB
Imports Galtarix.IKdoLib
Imports Xunit

''' <summary>
''' The batch catalog session of the batch info, site and support tabs (Galtarix.AbsDB).
''' </summary>
Public Class BatchInfoTests

    <Fact>
    Public Sub ReleaseSetup_IsReadAndWrittenInATransaction_OfALockedBatch()
        CreateCaptureDatabase()
        AddBatches()
        Dim oSession As AbsOpsSession = AbsLogin.OpenOpsSession(0)
        Try
            Assert.Null(oSession.GetBatchInfo(99))
            Dim oInfo As AbsBatchInfo = oSession.GetBatchInfo(2)
            Assert.Equal("Batch B", oInfo.Name)
            Assert.Equal("Invoices", oInfo.BatchClassName)
            Assert.Equal(AbsBatchState.Suspended, oInfo.State)

            Dim oBatch As AbsBatch = oSession.LockBatch(oInfo, 8)
            ' Another session finds the batch in use.
            Dim oOther As AbsOpsSession = AbsLogin.OpenOpsSession(0)
            Dim oLocked As COMException = Assert.Throws(Of COMException)(Function() oOther.LockBatch(oOther.GetBatchInfo(2), 8))
            Assert.Equal(KdoErrors.Locked, oLocked.ErrorCode And &HFFFF)

            Dim oDocs As AbsDocumentDefColl = oBatch.BatchDef.GetDocumentDefColl(2, 1)
            Assert.Equal({"Invoice", "Credit note"}, oDocs.Select(Function(o) o.Name).ToArray())
            Dim oSetup As AbsReleaseSetup = oBatch.BatchDef.GetReleaseSetupCollFromDocDef(oDocs(0), 2, 2)(0)
            Assert.Equal("DSN=Invoices", oSetup.ConnectString)
            Assert.Equal("C:\Release\Pdf", oSetup.GaltarixPDFDir)

            ' Without AllowBatchClassUpdates the setup refuses changes.
            Assert.Throws(Of COMException)(Sub() oSetup.ReleaseDir = "D:\Img")
            oSession.AllowBatchClassUpdates = True
            oSession.BeginTransaction()
            oSetup.ReleaseDir = "D:\Img"
            oSession.CancelTransaction()
            oSession.BeginTransaction()
            oSetup.TextFileDir = "D:\Txt"
            oSession.EndTransaction()
            Assert.False(oSession.InTransaction)
            Dim oReread As AbsReleaseSetup = oBatch.BatchDef.GetReleaseSetup(oDocs(0))
            Assert.Equal("C:\Release\Img", oReread.ReleaseDir)
            Assert.Equal("D:\Txt", oReread.TextFileDir)

            oSession.UnlockBatch(oBatch)
            oOther.UnlockBatch(oOther.LockBatch(oOther.GetBatchInfo(2), 8))
            oOther.CloseBatchCatDb()
        Finally
            oSession.CloseBatchCatDb()
        End Try
    End Sub

End Class

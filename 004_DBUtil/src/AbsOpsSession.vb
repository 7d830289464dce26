Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' A session on the batch catalog of the configured database: batch information, batch locks,
    ''' the unique document id counter and a transaction for batch class updates.
    ''' </summary>
    Public Class AbsOpsSession
        Implements IDisposable

        Private ReadOnly m_oDatabase As New KdoDatabase()
        Private ReadOnly m_strLockOwner As String = Environment.MachineName & ":" & Guid.NewGuid().ToString("N")

        Friend Sub New()
            m_oDatabase.Open()
        End Sub

        Friend ReadOnly Property Database As KdoDatabase
            Get
                Return m_oDatabase
            End Get
        End Property

        ''' <summary>
        ''' While False, a release setup refuses changes.
        ''' </summary>
        Public Property AllowBatchClassUpdates As Boolean

        ''' <summary>
        ''' The batch with this external id, or Nothing when the catalog has none.
        ''' </summary>
        Public Function GetBatchInfo(ByVal lBatchId As Integer) As AbsBatchInfo
            Dim oRs As KdoRecordset = m_oDatabase.QueryParameters("SELECT ExternalBatchID, BatchName, BatchDefID, ClassName, State, RelVersion FROM BatchCatalog WHERE ExternalBatchID = @p0", lBatchId)
            If oRs.EOF Then
                Return Nothing
            End If
            Return New AbsBatchInfo With {.ExternalBatchID = oRs.FieldValueLong(0), .Name = oRs.FieldValueString(1), .BatchClassID = oRs.FieldValueLong(2),
                .BatchClassName = oRs.FieldValueString(3), .State = CType(oRs.FieldValueLong(4), AbsBatchState), .RelVersion = oRs.FieldValueLong(5)}
        End Function

        ''' <summary>
        ''' Locks the batch for this session; a batch that another session holds is refused.
        ''' </summary>
        Public Function LockBatch(ByVal oBatchInfo As AbsBatchInfo, ByVal nMode As Integer) As AbsBatch
            If m_oDatabase.ExecuteParameters("UPDATE BatchCatalog SET LockedBy = @p0 WHERE ExternalBatchID = @p1 AND (LockedBy IS NULL OR LockedBy = @p0)", m_strLockOwner, oBatchInfo.ExternalBatchID) = 0 Then
                Throw KdoErrors.Create(KdoErrors.Locked, "The batch " & oBatchInfo.Name & " is in use or no longer exists.")
            End If
            Return New AbsBatch(Me, oBatchInfo)
        End Function

        Public Sub UnlockBatch(ByVal oBatch As AbsBatch)
            m_oDatabase.ExecuteParameters("UPDATE BatchCatalog SET LockedBy = NULL WHERE ExternalBatchID = @p0 AND LockedBy = @p1", oBatch.Info.ExternalBatchID, m_strLockOwner)
        End Sub

        ''' <summary>
        ''' The id that the next document gets (KGlobal.UniqueDocID).
        ''' </summary>
        Public Property UniqueDocID As Integer
            Get
                Return m_oDatabase.QueryParameters("SELECT UniqueDocID FROM KGlobal").FieldValueLong(0)
            End Get
            Set(ByVal value As Integer)
                m_oDatabase.ExecuteParameters("UPDATE KGlobal SET UniqueDocID = @p0", value)
            End Set
        End Property

        Public Sub BeginTransaction()
            m_oDatabase.BeginTransaction()
        End Sub

        Public Sub EndTransaction()
            m_oDatabase.CommitTransaction()
        End Sub

        Public Sub CancelTransaction()
            m_oDatabase.RollbackTransaction()
        End Sub

        Public ReadOnly Property InTransaction As Boolean
            Get
                Return m_oDatabase.IsInTransaction
            End Get
        End Property

        ''' <summary>
        ''' Closes the session; an open transaction is rolled back.
        ''' </summary>
        Public Sub CloseBatchCatDb()
            m_oDatabase.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            CloseBatchCatDb()
        End Sub

    End Class

End Namespace

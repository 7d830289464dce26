Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' A batch locked by AbsOpsSession.LockBatch, with its batch class; AbsOpsSession.UnlockBatch
    ''' frees it.
    ''' </summary>
    Public Class AbsBatch

        Friend Sub New(ByVal oSession As AbsOpsSession, ByVal oInfo As AbsBatchInfo)
            Info = oInfo
            BatchDef = New AbsBatchDef(oSession, oInfo.BatchClassID)
        End Sub

        Public ReadOnly Property Info As AbsBatchInfo
        Public ReadOnly Property BatchDef As AbsBatchDef

    End Class

End Namespace

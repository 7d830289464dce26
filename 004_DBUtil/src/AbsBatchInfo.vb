Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' A batch of the catalog as AbsOpsSession.GetBatchInfo reads it.
    ''' </summary>
    Public Class AbsBatchInfo
        Public Property ExternalBatchID As Integer
        Public Property Name As String
        Public Property BatchClassID As Integer
        Public Property BatchClassName As String
        Public Property State As AbsBatchState
        Public Property RelVersion As Integer
    End Class

End Namespace

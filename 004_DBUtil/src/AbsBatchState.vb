Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' The state of a batch in the batch catalog (BatchCatalog.State).
    ''' </summary>
    Public Enum AbsBatchState
        Ready = 2
        InProgress = 4
        Suspended = 8
        [Error] = 32
        Completed = 64
        Reserved = 128
        InProgressInModule = 512
    End Enum

    ''' <summary>
    ''' The suspended states that tell where a batch stopped; the other states are those of
    ''' AbsBatchState.
    ''' </summary>
    Public Enum DORVOLINBatchState
        SuspendedDuringExport = 1024
        SuspendedDuringImport = 2048
        SuspendedDuringKamRecognition = 4096
    End Enum

End Namespace

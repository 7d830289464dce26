''' <summary>
''' Type of an ACI task.
''' </summary>
''' <remarks></remarks>
Public Enum ACITaskType
    ''' <summary>
    ''' Numbering starts at 1, so a default of 0 is not a valid task type.
    ''' </summary>
    MainProcess = 1
    DownloadingProcess = 2
    UploadingProcess = 3
End Enum

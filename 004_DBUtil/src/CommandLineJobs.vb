Imports System.Text.RegularExpressions

''' <summary>
''' The routines of the command-line jobs that My.MyApplication starts (issue 7). They are not
''' written yet: each reports that it is not available and changes nothing.
''' </summary>
Friend Module CommandLineJobs

    Private Sub ReportNotAvailable(ByVal strJob As String)
        Dim strMessage As String = strJob & ": not available in this build."
        Console.Error.WriteLine(strMessage)
        LogError(0, "CommandLineJobs." & strJob, 0, strMessage, False)
    End Sub

    ''' <summary>
    ''' True when /Install or /UnInstall was given (the job then ends the program); without them the
    ''' program goes on to its window.
    ''' </summary>
    Friend Function CommandLineInstall() As Boolean
        If Regex.IsMatch(Command(), "[-/](un)?install\b", RegexOptions.IgnoreCase) Then
            ReportNotAvailable("CommandLineInstall")
            Return True
        End If
        Return False
    End Function

    Friend Sub PatchStatisticalDatabases(ByVal bPatchDB As Boolean)
        ReportNotAvailable("PatchStatisticalDatabases")
    End Sub

    Friend Sub PatchDatabases(ByVal bPatchDB As Boolean)
        ReportNotAvailable("PatchDatabases")
    End Sub

    Friend Sub UnPatchStatisticalDatabases(ByVal eServicePack As DorvolinServicePackNum)
        ReportNotAvailable("UnPatchStatisticalDatabases")
    End Sub

    Friend Sub UnPatchDatabases(ByVal eServicePack As DorvolinServicePackNum)
        ReportNotAvailable("UnPatchDatabases")
    End Sub

    Friend Sub DeleteLocalPubTypeTemplates()
        ReportNotAvailable("DeleteLocalPubTypeTemplates")
    End Sub

    Friend Sub CleanupStatsData(ByVal nDays As Short, ByVal bNoLogging As Boolean)
        ReportNotAvailable("CleanupStatsData")
    End Sub

    Friend Sub TryExclusiveDatabaseConnection()
        ReportNotAvailable("TryExclusiveDatabaseConnection")
    End Sub

    Friend Sub LocalizationID()
        ReportNotAvailable("LocalizationID")
    End Sub

    Friend Sub DumpSchema()
        ReportNotAvailable("DumpSchema")
    End Sub

    Friend Sub RegisterODP()
        ReportNotAvailable("RegisterODP")
    End Sub

    Friend Class SchemaGenerator
        Public Shared Sub BackupSchemaFiles(ByVal bPatchDB As Boolean)
            ReportNotAvailable("SchemaGenerator.BackupSchemaFiles")
        End Sub

        Public Shared Sub ReGenerateSchemaFiles()
            ReportNotAvailable("SchemaGenerator.ReGenerateSchemaFiles")
        End Sub
    End Class

End Module

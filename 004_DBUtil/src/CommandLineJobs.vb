Imports System.IO
Imports System.Text.RegularExpressions
Imports Galtarix.IObroVia

''' <summary>
''' The routines of the command-line jobs that My.MyApplication starts. They run without a window:
''' what goes wrong is written to the capture log, and a result that the installer reads is the
''' program's exit code.
''' </summary>
Friend Module CommandLineJobs

    ''' <summary>
    ''' Exit codes of /tryexclusive: the database could be opened exclusively, or it is in use.
    ''' </summary>
    Friend Const ExclusiveSuccess As Integer = 0
    Friend Const ExclusiveInUse As Integer = 1

    ''' <summary>
    ''' Statistics rows that one call of a delete procedure removes.
    ''' </summary>
    Private Const cm_nStatsRowsPerCall As Integer = 1000

    Private Sub LogJobError(ByVal strJob As String, ByVal ex As Exception)
        LogError(Err.Number, "CommandLineJobs." & strJob, 0, ex.Message, False)
    End Sub

    ''' <summary>
    ''' /Install installs the configured database (with the site of /siteid: /sitename: [/siteguid:]),
    ''' /UnInstall removes it. True when either switch was given (the job then ends the program);
    ''' without them the program goes on to its window.
    ''' </summary>
    Friend Function CommandLineInstall() As Boolean
        Dim bUnInstall As Boolean = Regex.IsMatch(Command(), "[-/]uninstall\b", RegexOptions.IgnoreCase)
        If Not bUnInstall AndAlso Not Regex.IsMatch(Command(), "[-/]install\b", RegexOptions.IgnoreCase) Then
            Return False
        End If
        Try
            If bUnInstall Then
                UnInstallDatabase()
            Else
                InstallDatabase()
            End If
        Catch ex As Exception
            LogJobError(If(bUnInstall, "UnInstall", "Install"), ex)
            Environment.ExitCode = 1
        End Try
        Return True
    End Function

    ''' <summary>
    ''' An installed database stays as it is. A configuration without a database system gets the
    ''' product's own instance (Standard); one that names a SQL Server database creates it, or installs
    ''' into it where it exists already; Oracle and DB2 install into the existing database. The site
    ''' of the command line (kept in Site.tmp until it is written) becomes the database's site.
    ''' </summary>
    Private Sub InstallDatabase()
        Dim oConfig As IDorvolinConfig = GetIDorvolinConfig()
        If oConfig.IsDatabaseInstalled Then
            LogError(0, "CommandLineJobs.Install", 0, "The database " & oConfig.DatabaseName & " is installed already.", False)
            Return
        End If
        Dim oSite As New clsSiteInformation
        oSite.Save()
        If oConfig.DataArchitecture.Length = 0 OrElse CType(oConfig, Galtarix.ObroVia.DorvolinConfig).IsStandardArchitecture Then
            Using oStandard As New ctlStandard
                oStandard.Install(oConfig, False)
            End Using
        ElseIf oConfig.IsDBMSOracle OrElse oConfig.IsDBMSIbmDb2 Then
            Using oInstaller As New clsDatabaseInstaller
                oInstaller.InstallExistingDatabase(oConfig, False)
            End Using
        Else
            Using oInstaller As New clsDatabaseInstaller
                Try
                    oInstaller.CreateDatabase(oConfig, False)
                Catch ex As System.Runtime.InteropServices.COMException When (ex.ErrorCode And &HFFFF) = KdoErrors.DatabaseExists
                    oInstaller.InstallExistingDatabase(oConfig, False)
                End Try
            End Using
        End If
        If Not String.IsNullOrEmpty(oSite.SiteName) Then
            Dim oSiteInfo As AbsSiteInfo = AbsLogin.SiteInfo
            oSiteInfo.SiteID = CShort(oSite.SiteID)
            oSiteInfo.SiteName = oSite.SiteName
            oSiteInfo.Update()
            If oSite.SiteGuid.Length > 0 Then
                Using oDb As New KdoDatabaseRtc
                    oDb.OpenAdmin()
                    oDb.ExecuteParameters("UPDATE SiteInfo SET SiteGUID = @p0", "{" & oSite.SiteGuid.Trim("{"c, "}"c).ToUpperInvariant() & "}")
                End Using
            End If
        End If
        oSite.CleanUp()
    End Sub

    ''' <summary>
    ''' A database that the program created is dropped; one that existed before stays. Either way
    ''' the configuration no longer counts it as installed.
    ''' </summary>
    Private Sub UnInstallDatabase()
        Dim oConfig As IDorvolinConfig = GetIDorvolinConfig()
        If Not oConfig.IsDatabaseInstalled Then
            LogError(0, "CommandLineJobs.UnInstall", 0, "No database is installed.", False)
            Return
        End If
        If oConfig.IsCreatedDatabase OrElse oConfig.IsAscentCaptureInstance Then
            Using oDb As New KdoDatabaseRtc
                oDb.DeleteDatabase()
            End Using
        End If
        oConfig.IsDatabaseInstalled = False
        Dim oSite As New clsSiteInformation
        oSite.CleanUp()
    End Sub

    ''' <summary>
    ''' The schema level of the configured system database (KGlobal.ServicePack), which its
    ''' statistics share.
    ''' </summary>
    Private Function SchemaLevel() As DorvolinServicePackNum
        Using oDb As New KdoDatabaseRtc
            oDb.Open()
            Return oDb.ServicePack
        End Using
    End Function

    ''' <summary>
    ''' Takes the system database (bStats: its statistics) from level eFrom to eTo; without bPatchDB
    ''' the statements are written to PatchDB.sql for the administrator to run.
    ''' </summary>
    Private Sub ChangeSchemaLevel(ByVal strJob As String, ByVal bStats As Boolean, ByVal bPatchDB As Boolean, ByVal eTo As DorvolinServicePackNum)
        Try
            Dim eFrom As DorvolinServicePackNum = SchemaLevel()
            Using oDb As New KdoDatabaseRtc
                oDb.OpenForPatch(bStats, Not bPatchDB)
                oDb.ChangeSchemaLevel(bStats, eFrom, eTo)
            End Using
        Catch ex As Exception
            LogJobError(strJob, ex)
            Environment.ExitCode = 1
        End Try
    End Sub

    Friend Sub PatchStatisticalDatabases(ByVal bPatchDB As Boolean)
        ChangeSchemaLevel("PatchStatisticalDatabases", True, bPatchDB, KdoDatabaseRtc.CurrentServicePack)
    End Sub

    Friend Sub PatchDatabases(ByVal bPatchDB As Boolean)
        ChangeSchemaLevel("PatchDatabases", False, bPatchDB, KdoDatabaseRtc.CurrentServicePack)
    End Sub

    Friend Sub UnPatchStatisticalDatabases(ByVal eServicePack As DorvolinServicePackNum)
        ChangeSchemaLevel("UnPatchStatisticalDatabases", True, True, eServicePack)
    End Sub

    Friend Sub UnPatchDatabases(ByVal eServicePack As DorvolinServicePackNum)
        ChangeSchemaLevel("UnPatchDatabases", False, True, eServicePack)
    End Sub

    ''' <summary>
    ''' The local copies of the publication-type template database (PubTypeTemplate.* in the local
    ''' folder), which are taken from the server again once its schema changed.
    ''' </summary>
    Friend Sub DeleteLocalPubTypeTemplates()
        Try
            Dim strLocalPath As String = AscentInfo.LocalPath
            If String.IsNullOrEmpty(strLocalPath) OrElse Not Directory.Exists(strLocalPath) Then
                Return
            End If
            For Each strFile As String In Directory.GetFiles(strLocalPath, "PubTypeTemplate*")
                File.Delete(strFile)
            Next
        Catch ex As Exception
            LogJobError("DeleteLocalPubTypeTemplates", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the statistics older than nDays days through the statistics procedures, a batch of
    ''' rows per call; unless bNoLogging, the count and what each procedure deleted go to
    ''' DeleteStats_&lt;time&gt;.log in the temp folder.
    ''' </summary>
    Friend Sub CleanupStatsData(ByVal nDays As Short, ByVal bNoLogging As Boolean)
        Dim dtmThrough As DateTime = DateTime.Now.AddDays(-nDays)
        Dim oLog As New List(Of String)
        Try
            Using oDb As New KdoDatabaseRtc
                oDb.OpenStatsDB()
                Using oCount As KdoCommand = oDb.GetNewCommand("procCountStatsRecords", Galtarix.IKdoLib.CommandType.KDO_CMD_STOREDPROCEDURE)
                    oCount.AddParameter("ThruDate", dtmThrough, 0, ParameterType.KDOPRM_TYPE_DATE)
                    oLog.Add(String.Format("{0}: {1} statistics records through {2:yyyy-MM-dd HH:mm:ss}", DateTime.Now, oCount.OpenRecordset().FieldValueLong(0), dtmThrough))
                End Using
                For Each strProcedure As String In {"procDeleteStatsBatchModule", "procDeleteStatsBatchModule2", "procDeleteStatsBatch", "procDeleteStatsModuleLaunch", "procDeleteStatsFormType", "procDeleteStatsAdministrative"}
                    Dim nTotal As Integer = 0
                    Dim nDeleted As Integer
                    Do
                        Using oDelete As KdoCommand = oDb.GetNewCommand(strProcedure, Galtarix.IKdoLib.CommandType.KDO_CMD_STOREDPROCEDURE)
                            oDelete.AddParameter("ThruDate", dtmThrough, 0, ParameterType.KDOPRM_TYPE_DATE)
                            oDelete.AddParameter("RowDelete", cm_nStatsRowsPerCall, 0, ParameterType.KDOPRM_TYPE_LONG)
                            oDelete.AddParameter("DeletedRows", 0, 0, ParameterType.KDOPRM_TYPE_LONG)
                            oDb.BeginTransaction()
                            oDelete.Execute(False)
                            oDb.CommitTransaction()
                            nDeleted = CInt(oDelete.get_ParameterValue(2))
                        End Using
                        nTotal += nDeleted
                    Loop While nDeleted > 0
                    oLog.Add(String.Format("{0}: {1} deleted {2}", DateTime.Now, strProcedure, nTotal))
                Next
            End Using
        Catch ex As Exception
            oLog.Add(String.Format("{0}: {1}", DateTime.Now, ex.Message))
            LogJobError("CleanupStatsData", ex)
            Environment.ExitCode = 1
        End Try
        If Not bNoLogging Then
            File.AppendAllLines(Path.Combine(Path.GetTempPath(), "DeleteStats_" & DateTime.Now.ToString("yyyyMMddHHmmss") & ".log"), oLog)
        End If
    End Sub

    ''' <summary>
    ''' Opens the system database exclusively and closes it again; the exit code is ExclusiveSuccess,
    ''' or ExclusiveInUse when another connection holds it. With PatchDB "0" (the patch is written
    ''' as a script) the database is not touched.
    ''' </summary>
    Friend Sub TryExclusiveDatabaseConnection()
        Environment.ExitCode = ExclusiveSuccess
        Using oInstallKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Galtarix Image Products\Ascent Capture\3.0")
            If oInstallKey IsNot Nothing AndAlso "0".Equals(oInstallKey.GetValue("PatchDB")) Then
                Return
            End If
        End Using
        Try
            Using oDb As New KdoDatabaseRtc
                oDb.OpenExclusive()
            End Using
        Catch ex As Exception
            LogJobError("TryExclusiveDatabaseConnection", ex)
            Environment.ExitCode = ExclusiveInUse
        End Try
    End Sub

    ''' <summary>
    ''' The exit code is the locale id (LCID) of the product's language, e.g. 1033 for en-US.
    ''' </summary>
    Friend Sub LocalizationID()
        Try
            Environment.ExitCode = Globalization.CultureInfo.GetCultureInfo(AscentInfo.GetCultureInfoName()).LCID
        Catch ex As Exception
            LogJobError("LocalizationID", ex)
            Environment.ExitCode = Globalization.CultureInfo.InvariantCulture.LCID
        End Try
    End Sub

    ''' <summary>
    ''' Writes the schema files (see SchemaGenerator) of the databases as they are now.
    ''' </summary>
    Friend Sub DumpSchema()
        SchemaGenerator.ReGenerateSchemaFiles()
    End Sub

    ''' <summary>
    ''' Makes the Oracle client (ODP.NET, Oracle.DataAccess.dll) of the newest installation that the
    ''' registry names loadable from the program's folder, where the Oracle connections look first.
    ''' </summary>
    Friend Sub RegisterODP()
        Dim strOdpNetPath As String = Galtarix.ObroVia.DataProvider.FindODPNetBinaryPath()
        If strOdpNetPath.Length = 0 Then
            LogError(0, "CommandLineJobs.RegisterODP", 0, "ODP.NET is not installed.", False)
            Environment.ExitCode = 1
            Return
        End If
        Dim strDll As String = Path.Combine(strOdpNetPath, "bin\4\Oracle.DataAccess.dll")
        If Not File.Exists(strDll) Then
            strDll = Path.Combine(strOdpNetPath, "bin\2.x\Oracle.DataAccess.dll")
        End If
        File.Copy(strDll, Path.Combine(My.Application.Info.DirectoryPath, "Oracle.DataAccess.dll"), True)
    End Sub

    ''' <summary>
    ''' The schema files: the schema dump (tables, columns, keys, procedures...) of the system
    ''' database and of the statistics database, System.txt and Statistics.txt in the Schema folder of
    ''' the server folder. A patch backs them up into Schema\Backup first and writes them anew after.
    ''' </summary>
    Friend Class SchemaGenerator

        Friend Shared ReadOnly Property SchemaFolder As String
            Get
                Return Path.Combine(AscentInfo.ServerPath, "Schema")
            End Get
        End Property

        ''' <summary>
        ''' Copies the schema files into Schema\Backup. Without bPatchDB the patch is written to
        ''' PatchDB.sql, so an earlier script is kept as PatchDB.sql.bak and the new one starts afresh.
        ''' </summary>
        Public Shared Sub BackupSchemaFiles(ByVal bPatchDB As Boolean)
            Try
                If Directory.Exists(SchemaFolder) Then
                    Dim strBackup As String = Path.Combine(SchemaFolder, "Backup")
                    Directory.CreateDirectory(strBackup)
                    For Each strFile As String In Directory.GetFiles(SchemaFolder, "*.txt")
                        File.Copy(strFile, Path.Combine(strBackup, Path.GetFileName(strFile)), True)
                    Next
                End If
                Dim strScript As String = Path.Combine(Path.GetTempPath(), "PatchDB.sql")
                If Not bPatchDB AndAlso File.Exists(strScript) Then
                    File.Copy(strScript, strScript & ".bak", True)
                    File.Delete(strScript)
                End If
            Catch ex As Exception
                LogJobError("SchemaGenerator.BackupSchemaFiles", ex)
            End Try
        End Sub

        Public Shared Sub ReGenerateSchemaFiles()
            Try
                Directory.CreateDirectory(SchemaFolder)
                Using oDb As New KdoDatabaseRtc
                    oDb.Open()
                    File.WriteAllLines(Path.Combine(SchemaFolder, "System.txt"), oDb.GetSchema())
                    oDb.OpenStatsDB()
                    File.WriteAllLines(Path.Combine(SchemaFolder, "Statistics.txt"), oDb.GetSchema())
                End Using
            Catch ex As Exception
                LogJobError("SchemaGenerator.ReGenerateSchemaFiles", ex)
                Environment.ExitCode = 1
            End Try
        End Sub
    End Class

End Module

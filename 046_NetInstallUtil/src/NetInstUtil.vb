' Command-line helper for an installer. Main looks for one switch, such as /TryExclusive2, /RegAsm
' or /MSI_backup, in the process command line and returns the exit code of the action that switch
' selects. It returns 0 when no switch matches. Every action reads its options through
' ReadCmdLineOption and its settings from HKLM registry values, and writes results through
' AppendToLog and PrintExceptionToLog into the file named by /logfile or a default file in the
' temp folder. BackupForUpgrade and RestoreFromUpgrade work as a pair: the backup copies a
' registry tree and data folders, then records their locations under the backup key and in a flag
' file in the temp folder, and the restore reads those records back. Most actions catch their own
' exceptions, log them and still return 0.
Imports System
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices.Marshal
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml
Imports System.Security
Imports System.Data.SqlClient
Imports Microsoft.Win32

Module NetInstUtil

    ''' <summary>
    ''' HKLM key that the actions read for CurrentVersion, ServerPath, ExePath, LocalPath and
    ''' PatchDB. BackupForUpgrade copies its whole tree under the backup key, and RestoreFromUpgrade
    ''' copies that tree back here.
    ''' </summary>
    Private Const cm_strKCRegKey = "Software\Galtarix Image Products\Ascent Capture\3.0"
    ''' <summary>
    ''' HKLM backup key. Its "3.0" subkey holds the copied tree, and its values (FlagFile, Backup,
    ''' Config, ExePath, ServerPath, LocalPath, PreviousVersion and the optional folder entries) are
    ''' written by BackupForUpgrade and read by RestoreFromUpgrade.
    ''' </summary>
    Private Const cm_strKCSetupRegKey = "Software\Galtarix Image Products\Ascent Capture\Backup"
    ''' <summary>
    ''' Only the "Enabled" value of its ACIS\ACI Service subkey is read, in BackupForUpgrade.
    ''' </summary>
    Private Const cm_strKCSRegKey = "Software\Galtarix Image Products\Ascent Capture Service"
    ''' <summary>
    ''' Section name written as the only line of the backup flag file, e.g. "[MSI_Upgrade]".
    ''' </summary>
    Private Const cm_strMsiUpgrade = "MSI_Upgrade"
    ''' <summary>
    ''' Assigned to the Password and ActivatePassword properties of the late-bound database objects
    ''' before they connect.
    ''' </summary>
    Private Const cm_strKdoLibPassword = "<KDOLIB_PASSWORD>"

    ''' <summary>
    ''' Set first thing in Main. AppendToLog reads FileVersion from it while building each line, so
    ''' a log call made before it is set throws inside AppendToLog's Try and writes nothing.
    ''' </summary>
    Private m_oFileVersionInfo As FileVersionInfo = Nothing

    ''' <summary>
    ''' Keeps the low 16 bits of a COM error code, so any facility or severity bits in the high word
    ''' do not affect the comparison with cm_nDorvolinErr_Database_InUse. For example,
    ''' &amp;H80040FDA And &amp;HFFFF gives &amp;H0FDA.
    ''' </summary>
    Private Const cm_nComErrorMask As Integer = &HFFFF&
    ''' <summary>
    ''' The database-in-use code. Matching it is the only way either exclusive-connection check
    ''' returns its failure code 1.
    ''' </summary>
    Private Const cm_nDorvolinErr_Database_InUse As Integer = &HFDA
    ''' <summary>
    ''' Single-threaded apartment for the late-bound COM objects that the actions create with
    ''' CreateObject.
    ''' </summary>
    <STAThread()>
    Public Function Main() As Integer
        ' Read before the first log call, because every AppendToLog line includes this file
        ' version.
        m_oFileVersionInfo = FileVersionInfo.GetVersionInfo(Assembly.GetExecutingAssembly().Location)

        AppendToLog($"Executing command: [{System.Environment.CommandLine}]")

        ' Switches are tested in this order and the first match wins. The patterns have no word
        ' boundary, so "/TryExclusive2" also matches "[-/]TryExclusive" and must be tested first.
        ' A switch counts even when it appears inside another option's value.
        If Regex.IsMatch(Command(), "[-/]TryExclusive2", RegexOptions.IgnoreCase) Then
            Return TryExclusiveDatabaseConnection2()
        End If
        ' Reached only when /TryExclusive2 is absent.
        If Regex.IsMatch(Command(), "[-/]TryExclusive", RegexOptions.IgnoreCase) Then
            Return TryExclusiveDatabaseConnection()
        End If
        If Regex.IsMatch(Command(), "[-/]RemoteSiteBatchCountCheck", RegexOptions.IgnoreCase) Then
            Return RemoteSiteBatchCheck()
        End If
        If Regex.IsMatch(Command(), "[-/]ShortcutCleanup", RegexOptions.IgnoreCase) Then
            Return CleanUpShortCuts()
        End If
        If Regex.IsMatch(Command(), "[-/]ReportCleanup", RegexOptions.IgnoreCase) Then
            Return CleanUpReports()
        End If
        If Regex.IsMatch(Command(), "[-/]KCLanguageID", RegexOptions.IgnoreCase) Then
            Return KCLanguageID()
        End If
        If Regex.IsMatch(Command(), "[-/]PatchActions", RegexOptions.IgnoreCase) Then
            Return PatchActions()
        End If
        If Regex.IsMatch(Command(), "[-/]Reporting", RegexOptions.IgnoreCase) Then
            Return ConfigReporting()
        End If
        If Regex.IsMatch(Command(), "[-/]RegAsm", RegexOptions.IgnoreCase) Then
            Return RegAsm()
        End If
        If Regex.IsMatch(Command(), "[-/]MSI_backup", RegexOptions.IgnoreCase) Then
            Return BackupForUpgrade()
        End If
        If Regex.IsMatch(Command(), "[-/]MSI_restore", RegexOptions.IgnoreCase) Then
            Return RestoreFromUpgrade()
        End If

        ' No recognised switch: nothing is done beyond logging the command line, and the exit code
        ' is 0.
        Return 0
    End Function

    ''' <summary>
    ''' Writes a language code into the /logfile path instead of appending a log line. It reads a
    ''' localization ID from a COM object, then takes the text after the first '#' on the first line
    ''' of the /LocIDPath file that starts with that ID. The code defaults to "en".
    ''' </summary>
    Private Function KCLanguageID() As Integer
        Dim strLogFile As String = GetLogfilePathFromCommandLine()
        Dim strLocIDPath As String = ReadCmdLineOption("LocIDPath")

        Dim oVariables As Object = Nothing
        Dim strCurrentVariable As String = String.Empty
        Dim strLocalizeLanguage As String = String.Empty
        Dim strLocalizeString As String = String.Empty

        Try

            ' Exact string comparison with "8.0". Any other value, including a missing one
            ' (Nothing), selects the second ProgID.
            If (String.Compare(ReadRegStringValue(cm_strKCRegKey, "CurrentVersion"), "8.0") = 0) Then
                oVariables = CreateObject("DORVOLINVariables.Interface")
            Else
                oVariables = CreateObject("Galtarix.FenveLor.Interface")
            End If

            ' Late-bound property read. If the ProgID is not registered or the member is missing,
            ' the catch below supplies a fixed ID instead.
            strCurrentVariable = oVariables.LocalizationID
        Catch exc As Exception
            ' Fallback prefix used to search the localization file when no ID could be read.
            strCurrentVariable = "VALIDATION OPERATOR'S STATION ID"
        End Try

        ' Stays "en" when no line matches. If the file read throws, nothing is written at all,
        ' because the writer is in the same Try.
        strLocalizeLanguage = "en"
        Try

            ' The ID file is opened as UTF-16, one entry per line, in the form "<ID>#<language>".
            Using objStreamReader As New StreamReader(strLocIDPath, System.Text.Encoding.Unicode)
                strLocalizeString = objStreamReader.ReadLine()

                Do While Not strLocalizeString Is Nothing

                    ' Case-sensitive prefix match. For example, "VALIDATION OPERATOR'S STATION
                    ' ID#de" yields "de". A matching line without '#' makes Split return one
                    ' element, so index 1 throws, the catch logs it and no output is written.
                    If strLocalizeString.StartsWith(strCurrentVariable) Then
                        strLocalizeLanguage = strLocalizeString.Split("#"c)(1)
                        Exit Do
                    End If
                    strLocalizeString = objStreamReader.ReadLine()
                Loop

            End Using

            ' False overwrites the file. If this write fails, PrintExceptionToLog appends its
            ' message to the same path.
            Using writer As New StreamWriter(strLogFile, False)
                writer.Write(strLocalizeLanguage)
            End Using

        Catch exc As Exception
            PrintExceptionToLog("Language determination error:", exc)
        End Try

        ' Always 0. The language result travels only through the file.
        Return 0
    End Function

    ''' <summary>
    ''' Deletes each file named in the /linkspath list, resolved against /programdir. It then
    ''' removes /programdir if that leaves it with no files and no subdirectories. Every path
    ''' returns 0.
    ''' </summary>
    Private Function CleanUpShortCuts() As Integer
        Const FILE_ALREADY_REMOVED = 0
        Const CACK_DIR = 1
        Const FILE_REMOVED = 2
        Try

            Dim strProgramDir As String = ReadCmdLineOption("programdir")

            ' A missing program directory ends the action before the list file is opened.
            If Not Directory.Exists(strProgramDir) Then
                Return FILE_ALREADY_REMOVED
            End If

            Dim strLinksDocumentPath As String = ReadCmdLineOption("linkspath")
            ' The list is read as UTF-16 with one relative path per line. Lines are not trimmed,
            ' so stray spaces become part of the file name. An empty line combines to the
            ' directory itself, which File.Exists rejects.
            Using objStreamReader As New StreamReader(strLinksDocumentPath, System.Text.Encoding.Unicode)
                Dim strShortcutPath As String = objStreamReader.ReadLine()
                While Not strShortcutPath Is Nothing
                    ' If a line holds an absolute path, Path.Combine returns that path unchanged,
                    ' so files outside /programdir can be deleted too.
                    Dim strShortcutFilePath As String = Path.Combine(strProgramDir, strShortcutPath)
                    If File.Exists(strShortcutFilePath) Then
                        File.Delete(strShortcutFilePath)
                    End If
                    strShortcutPath = objStreamReader.ReadLine()
                End While

                ' Directory.Delete without the recursive flag fails on a non-empty directory, so
                ' only the top level is checked before deleting.
                Dim strFiles As String() = Directory.GetFiles(strProgramDir)
                Dim strDirs As String() = Directory.GetDirectories(strProgramDir)

                If strFiles.Length = 0 And strDirs.Length = 0 Then
                    Directory.Delete(strProgramDir)
                End If
            End Using

        Catch exc As Exception
            ' Any exception, such as a missing list file or a locked shortcut, stops the loop, so
            ' the remaining entries and the empty-directory removal are skipped.
            PrintExceptionToLog("Shortcuts", exc)
        End Try

        Return FILE_ALREADY_REMOVED
    End Function

    ''' <summary>
    ''' Like CleanUpShortCuts, but it reads the /reportpath list, trims each line, skips blank lines
    ''' and lines starting with '#', and never removes the program directory. It always returns 0.
    ''' </summary>
    Private Function CleanUpReports() As Integer
        Const FILE_ALREADY_REMOVED = 0
        Const CACK_DIR = 1
        Const FILE_REMOVED = 2
        Try

            Dim strProgramDir As String = ReadCmdLineOption("programdir")

            If Not Directory.Exists(strProgramDir) Then
                Return FILE_ALREADY_REMOVED
            End If

            Dim strReportDocumentPath As String = ReadCmdLineOption("reportpath")
            Using objStreamReader As New StreamReader(strReportDocumentPath, System.Text.Encoding.Unicode)
                Dim strReportPath As String = objStreamReader.ReadLine()
                While Not strReportPath Is Nothing
                    ' Trimmed first, so "  # note" is treated as a comment and "  a.rpt  "
                    ' resolves to "a.rpt".
                    strReportPath = strReportPath.Trim()
                    If Not String.IsNullOrEmpty(strReportPath) AndAlso Not strReportPath.StartsWith("#") Then
                        Dim strReportFilePath As String = Path.Combine(strProgramDir, strReportPath)
                        If File.Exists(strReportFilePath) Then
                            File.Delete(strReportFilePath)
                        End If
                    End If
                    strReportPath = objStreamReader.ReadLine()
                End While

            End Using

        Catch exc As Exception
            ' An exception ends processing of the rest of the list. It is logged and the action
            ' still returns 0.
            PrintExceptionToLog("Report Template", exc)
        End Try

        Return FILE_ALREADY_REMOVED
    End Function


    ''' <summary>
    ''' Checks whether the system database can be opened exclusively, and clears other users off it
    ''' when it cannot. It returns 1 only for the database-in-use error code; every other outcome
    ''' returns 0. If opening fails with a message that mentions ALTER DATABASE, the database is
    ''' switched to single-user and back to multi-user mode. If the message mentions ALTER
    ''' AVAILABILITY GROUP, the database is first removed from its group, then toggled, then
    ''' re-added on the primary and joined on each secondary replica.
    ''' </summary>
    Private Function TryExclusiveDatabaseConnection2() As Integer
        Const SUCCESS_CODE = 0
        Const FAILURE_CODE = 1
        Const WITHWARNING_CODE = 2

        Dim l_listKCServices = New List(Of String)

        ' Set only after both user-mode statements in the ALTER DATABASE branch succeed. The outer
        ' catch checks it before treating a MULTI_USER failure as success.
        Dim msqlMultiUserModeSet As Boolean = False

        Try

            Dim strPatchDB As String = ReadRegStringValue(cm_strKCRegKey, "PatchDB")
            ' Only an exact "0" skips the check. A missing value or any other value goes ahead.
            If Not String.IsNullOrEmpty(strPatchDB) AndAlso "0".Equals(strPatchDB) Then
                Return SUCCESS_CODE
            End If

            Dim dorvolinCfg As Object
            Dim l_backupFolder As String = Nothing
            dorvolinCfg = Nothing
            ' Failures here are swallowed. dorvolinCfg may then be Nothing and the backup setting
            ' empty, which sends control into the exclusive-open attempt. A Nothing config also
            ' makes the SQL credential lookup for each secondary replica throw, and that server's
            ' own catch absorbs it.
            Try
                dorvolinCfg = CreateObject("ObroVia.DorvolinConfig")
                dorvolinCfg.Password = cm_strKdoLibPassword
                l_backupFolder = dorvolinCfg.SqlServerBackupFile
            Catch exc As Exception
            End Try

            ' The exclusive open is tried only when no SQL Server backup file is configured. Any
            ' non-empty setting goes straight to success.
            If String.IsNullOrEmpty(l_backupFolder) Then
                Dim oWorkspace As Object
                Dim oMainSystemDatabase As Object
                ' Created outside the inner Try, so a creation failure goes to the outer catch.
                ' There it is logged as a warning and the method returns 0, unless the error is
                ' the in-use code.
                oWorkspace = CreateObject("ObroVia.DorvolinWorkspace")
                oMainSystemDatabase = Nothing
                Try
                    oWorkspace.Password = cm_strKdoLibPassword
                    ' Exclusive must be set before the connection is fetched, so that Open
                    ' requests exclusive access.
                    oWorkspace.Exclusive = True
                    oMainSystemDatabase = oWorkspace.GetACSystemConnection()
                    oMainSystemDatabase.Open()

                Catch comException As Exception

                    Dim strMessage As String = comException.Message
                    ' The exception type is compared by its full name, and ErrorCode is read
                    ' late-bound through CObj, so no compile-time reference to that exception type
                    ' is needed.
                    If comException.GetType().FullName = "Galtarix.ObroVia.Dbms.MsSql.MsSqlException" AndAlso
                        (CObj(comException).ErrorCode And cm_nComErrorMask) = cm_nDorvolinErr_Database_InUse Then
                        PrintExceptionToLog("TryExclusiveDatabaseConnection Error", comException)
                        Return FAILURE_CODE
                    ElseIf strMessage.Contains("ALTER DATABASE") Then
                        Dim db_Name As String = oMainSystemDatabase.Name
                        ' Closing brackets are doubled for identifier quoting. For example, "a]b"
                        ' becomes [a]]b] in the statements below.
                        db_Name = db_Name.Replace("]", "]]")
                        ' The pair leaves the database in multi-user mode. A failure in either
                        ' statement throws out of this Catch to the outer handler with
                        ' msqlMultiUserModeSet still False.
                        oMainSystemDatabase.Execute("ALTER DATABASE [" & db_Name & "] SET SINGLE_USER WITH NO_WAIT", False)
                        oMainSystemDatabase.Execute("ALTER DATABASE [" & db_Name & "] SET MULTI_USER WITH NO_WAIT", False)
                        msqlMultiUserModeSet = True
                    ElseIf strMessage.Contains("ALTER AVAILABILITY GROUP") Then
                        Dim db_Name As String = oMainSystemDatabase.Name
                        Dim sqlQuery As String = ""
                        Dim group_Id As String = ""
                        sqlQuery = $"SELECT group_id FROM sys.availability_databases_cluster WHERE database_name = '{db_Name.Replace("'", "''")}'"
                        db_Name = db_Name.Replace("]", "]]")

                        Dim reader As Object
                        reader = oMainSystemDatabase.GetDataReader(sqlQuery)

                        ' If no row is found, group_Id stays empty and the following lookups match
                        ' no group.
                        If Not reader.IsEOF Then
                            group_Id = reader.GetFieldValue(0).ToString().Replace("'", "''")
                        End If
                        reader.CloseReader()

                        sqlQuery = $"SELECT primary_replica FROM sys.dm_hadr_availability_group_states WHERE group_id = '{group_Id}'"
                        reader = oMainSystemDatabase.GetDataReader(sqlQuery)

                        Dim l_strPrimaryReplicaServerName As String = ""
                        ' The first field is read without an IsEOF check, so a missing row
                        ' surfaces as an exception from the reader.
                        l_strPrimaryReplicaServerName = reader.GetFieldValue(0).ToString()
                        reader.CloseReader()

                        Dim l_strAgName As String = ""
                        Dim l_strAgResourceId As String = ""
                        sqlQuery = $"SELECT ag_name, ag_resource_id FROM sys.dm_hadr_name_id_map WHERE ag_id = '{group_Id}'"

                        reader = oMainSystemDatabase.GetDataReader(sqlQuery)
                        ' The group name is bracket-escaped because it is used as an identifier;
                        ' the resource id is quote-escaped because it is used as a literal.
                        l_strAgName = reader.GetFieldValue(0).ToString().Replace("]", "]]")
                        l_strAgResourceId = reader.GetFieldValue(1).ToString().Replace("'", "''")
                        reader.CloseReader()

                        ' Maps each replica instance name to its node name for every instance
                        ' except the primary. A duplicate instance name makes Add throw, which
                        ' reaches the outer catch.
                        Dim dictHADatabases = New Dictionary(Of String, String)()

                        sqlQuery = $"SELECT node_name, instance_name FROM sys.dm_hadr_instance_node_map WHERE ag_resource_id = '{l_strAgResourceId}'"

                        reader = oMainSystemDatabase.GetDataReader(sqlQuery)

                        While Not reader.IsEOF
                            Dim l_serverName As String = reader.GetFieldValue(0).ToString()
                            Dim l_instanceName As String = reader.GetFieldValue(1).ToString()
                            ' Case-insensitive comparison, so the primary is excluded even when
                            ' the two queries return the name in different case.
                            If Not l_instanceName.Equals(l_strPrimaryReplicaServerName, StringComparison.OrdinalIgnoreCase) Then
                                dictHADatabases.Add(l_instanceName, l_serverName)
                            End If
                            reader.MoveNextRow()
                        End While

                        reader.CloseReader()

                        ' The context moves to master before the database is removed from the
                        ' group. The Finally below switches back to the database whether or not
                        ' the removal succeeded.
                        oMainSystemDatabase.Execute("USE MASTER", False)

                        Try
                            Try
                                oMainSystemDatabase.Execute("ALTER AVAILABILITY GROUP [" & l_strAgName & "] REMOVE DATABASE [" & db_Name & "]", False)
                                ' A fixed 2-second pause after the removal, before the user-mode
                                ' toggle.
                                Thread.Sleep(2000)
                            Catch ex As Exception
                                ' The catch only rethrows, so a failure still runs the Finally and
                                ' then leaves this branch.
                                Throw ex
                            End Try
                        Finally
                            oMainSystemDatabase.Execute("USE [" & db_Name & "]", False)
                        End Try

                        Try
                            Try
                                ' The same single-user/multi-user toggle as the plain ALTER
                                ' DATABASE branch, but msqlMultiUserModeSet is not set on this
                                ' path.
                                oMainSystemDatabase.Execute("ALTER DATABASE [" & db_Name & "] SET SINGLE_USER WITH NO_WAIT", False)
                                oMainSystemDatabase.Execute("ALTER DATABASE [" & db_Name & "] SET MULTI_USER WITH NO_WAIT", False)
                            Catch ex As Exception
                                Throw ex
                            End Try
                        Finally
                            ' Runs even when the toggle failed, so the database is always offered
                            ' back to the group on the primary. A failure here is raised to the
                            ' outer handler.
                            sqlQuery = $"ALTER AVAILABILITY GROUP [{l_strAgName}] ADD DATABASE [{db_Name}]"
                            oMainSystemDatabase.Execute("USE MASTER", False)
                            oMainSystemDatabase.Execute(sqlQuery, False)
                            oMainSystemDatabase.Execute("USE [" & db_Name & "]", False)
                            Thread.Sleep(2000)

                            ' Each secondary replica is joined separately over its own SqlClient
                            ' connection to that instance's master database. A failure for one
                            ' server is swallowed and the next server is tried.
                            For Each strServerName As String In dictHADatabases.Keys
                                Try
                                    Dim sqlClientConnected As Boolean = False
                                    Dim count As Integer = 1

                                    Dim connStr As String = String.Empty
                                    Dim authenticationStringValue As String = ""
                                    ' Windows authentication is reused only when the system
                                    ' connection uses it. Otherwise the SQL user ID and password
                                    ' from the config object are attached below through
                                    ' SqlCredential.
                                    If oMainSystemDatabase.ConnectionString.Contains("Integrated Security=SSPI") Then
                                        authenticationStringValue = "Integrated Security=SSPI"
                                    End If
                                    Dim masterConnectString As String = ";Database=master;"

                                    ' Pooling=false means each retry opens and closes a real
                                    ' connection rather than reusing a pooled one.
                                    connStr = "Application Name=NetInstallUtil.exe;Pooling=false; server=" & strServerName & ";" & authenticationStringValue & masterConnectString
                                    ' count starts at 1 and the loop runs while count < 60, so a
                                    ' secondary gets at most 59 attempts. Failed attempts sleep 5
                                    ' seconds each, so one server can take about 59 × 5 s ≈ 5
                                    ' minutes plus command and connect time.
                                    Do While sqlClientConnected = False And count < 60
                                        Dim l_sqlConnection = New SqlConnection()
                                        l_sqlConnection.ConnectionString = connStr
                                        If Not l_sqlConnection.ConnectionString.Contains("Integrated Security=SSPI") Then
                                            ' SqlCredential accepts only a read-only SecureString,
                                            ' so the password is copied in one character at a time
                                            ' and then locked.
                                            Dim securepwd As SecureString = New SecureString()
                                            For Each x As Char In dorvolinCfg.SqlPassword
                                                securepwd.AppendChar(x)
                                            Next
                                            securepwd.MakeReadOnly()
                                            Dim sqlCrede = New SqlCredential(dorvolinCfg.SqlUserID, securepwd)
                                            l_sqlConnection.Credential = sqlCrede
                                        End If
                                        ' An Open failure is outside the inner Try. It jumps to
                                        ' this server's outer catch and ends the retries for that
                                        ' server.
                                        l_sqlConnection.Open()
                                        ' Joins this secondary's copy of the database to the
                                        ' availability group that was re-added on the primary.
                                        sqlQuery = $"ALTER DATABASE [{db_Name}] SET HADR AVAILABILITY GROUP = [{l_strAgName}];"

                                        Dim cmdAddDataBase As New SqlCommand(sqlQuery, l_sqlConnection)
                                        cmdAddDataBase.CommandType = CommandType.Text
                                        ' A 5-second command timeout, so one stuck attempt does
                                        ' not hold up the retry loop for long.
                                        cmdAddDataBase.CommandTimeout = 5
                                        Try
                                            cmdAddDataBase.ExecuteNonQuery()
                                            sqlClientConnected = True
                                        Catch ex As Exception
                                            Thread.Sleep(5000)
                                        End Try
                                        count += 1
                                        l_sqlConnection.Close()
                                    Loop
                                Catch ex As Exception
                                End Try
                            Next
                            Thread.Sleep(2000)
                        End Try
                    End If

                End Try
            End If
            ' Reached after a successful exclusive open, after either recovery branch completes,
            ' and after an inner error that matched no branch.
            Return SUCCESS_CODE

        Catch comException As Exception
            If comException.GetType().FullName = "Galtarix.ObroVia.Dbms.MsSql.MsSqlException" AndAlso
                (CObj(comException).ErrorCode And cm_nComErrorMask) = cm_nDorvolinErr_Database_InUse Then
                PrintExceptionToLog("TryExclusiveDatabaseConnection2 Error", comException)
                Return FAILURE_CODE
            ElseIf (msqlMultiUserModeSet And comException.Message.Contains("ALTER DATABASE") And comException.Message.Contains("MULTI_USER")) Then
                ' Continue with the upgrade.  If databases were not in multi-user mode they were placed there
                Return SUCCESS_CODE
            Else
                ' Any other error is only logged as a warning; the method still returns success.
                PrintExceptionToLog("TryExclusiveDatabaseConnection2 Warning", comException)
            End If
            Return SUCCESS_CODE
        End Try
    End Function

    ''' <summary>
    ''' Simpler exclusive-open check through a different ProgID, with no recovery attempt. It
    ''' returns 1 for the in-use code, 2 when the message mentions ALTER DATABASE or ALTER
    ''' AVAILABILITY GROUP, and 0 otherwise, including when PatchDB is "0" or a backup file is
    ''' configured.
    ''' </summary>
    Private Function TryExclusiveDatabaseConnection() As Integer
        Const SUCCESS_CODE = 0
        Const FAILURE_CODE = 1
        Const WITHWARNING_CODE = 2

        Dim l_listKCServices = New List(Of String)

        Try

            Dim strPatchDB As String = ReadRegStringValue(cm_strKCRegKey, "PatchDB")
            If Not String.IsNullOrEmpty(strPatchDB) AndAlso "0".Equals(strPatchDB) Then
                Return SUCCESS_CODE
            End If

            Dim dorvolinCfg As Object
            Dim l_backupFolder As String = Nothing
            dorvolinCfg = Nothing
            Try
                dorvolinCfg = CreateObject("ObroVia.DorvolinConfig")
                ' Unlike TryExclusiveDatabaseConnection2, no password is set on the config object
                ' before the backup setting is read.
                l_backupFolder = dorvolinCfg.SqlServerBackupFile
            Catch exc As Exception

            End Try

            If String.IsNullOrEmpty(l_backupFolder) Then
                Dim m_dbMain As Object
                m_dbMain = CreateObject("IKdoLib.KdoDatabase")
                m_dbMain.ActivatePassword = cm_strKdoLibPassword
                ' Opening and immediately closing is the whole test. Success means no other
                ' connection held the database.
                m_dbMain.OpenExclusive()
                m_dbMain.Close()
            End If

            Return SUCCESS_CODE

        Catch comException As Exception

            ' VB fills Err from the caught exception, so its number is masked here instead of
            ' reading ErrorCode from the exception object.
            If (Err.Number And cm_nComErrorMask) = cm_nDorvolinErr_Database_InUse Then
                PrintExceptionToLog("TryExclusiveDatabaseConnection Error", comException)
                Return FAILURE_CODE
            ElseIf (comException.Message.Contains("ALTER DATABASE") Or comException.Message.Contains("ALTER AVAILABILITY GROUP")) Then
                ' Code 2 reports that the database needs user-mode or group changes, without
                ' making any of them.
                Return WITHWARNING_CODE
            Else
                PrintExceptionToLog("TryExclusiveDatabaseConnection Warning", comException)
            End If

            Return SUCCESS_CODE
        End Try
    End Function

    ''' <summary>
    ''' Returns the batch count when this is a remote site whose data setup requires a batch check,
    ''' 0 when either condition is false, and -1 if anything throws. AndAlso means
    ''' DBMSRequiresBatchCheck, which creates a COM object and may write a property, runs only for
    ''' remote sites.
    ''' </summary>
    Private Function RemoteSiteBatchCheck() As Integer
        Const EXECUTE_FAILCODE = -1
        Dim iRet As Integer = 0
        Try
            If IsRemoteSite() AndAlso DBMSRequiresBatchCheck() Then
                iRet = BatchesCountCheck()
            End If
        Catch exc As Exception
            PrintExceptionToLog("RemoteSiteBatchCheck Error", exc)
            Return EXECUTE_FAILCODE
        End Try
        Return iRet
    End Function

    ''' <summary>
    ''' Opens the batch database, reads the count and closes it. Exceptions are not caught here and
    ''' reach RemoteSiteBatchCheck, which returns -1.
    ''' </summary>
    Private Function BatchesCountCheck() As Integer
        Dim oBCDBClient As Object

        Dim nBatchesCnt As Integer = -1
        oBCDBClient = CreateObject("BCDBCom.BatchCatDBClient")

        oBCDBClient.OpenDatabase()
        nBatchesCnt = oBCDBClient.GetBatchCount()
        oBCDBClient.CloseDatabase()
        Return nBatchesCnt
    End Function

    ''' <summary>
    ''' True only when ServerPath\Config\ACConfig.xml has an /ACConfig/ACIServer element whose
    ''' RemoteSite attribute is exactly "1". A missing ServerPath value gives False without reading
    ''' any file. A missing or malformed XML file makes Load throw to the caller.
    ''' </summary>
    Private Function IsRemoteSite() As Boolean
        Const cm_FromImageLastAccess = "CACFG_CaptureInfo_FolderImageLastAccessTime"
        Const cm_defaultValue = 0

        Dim bRealRemoteSite As Boolean = False

        Dim strServerPath As String = ReadRegStringValue(cm_strKCRegKey, "ServerPath")

        If Not strServerPath Is Nothing Then
            ' Path.Combine inserts a separator only when ServerPath does not already end with one.
            Dim strConfigFilePath As String = Path.Combine(strServerPath, "Config\ACConfig.xml")
            Dim xmlConfig As New XmlDocument
            xmlConfig.Load(strConfigFilePath)

            Dim oACINode As XmlNode = xmlConfig.SelectSingleNode("/ACConfig/ACIServer")

            If Not oACINode Is Nothing Then
                Dim oRemoteSiteAttribute As XmlAttribute = oACINode.Attributes("RemoteSite")

                If Not oRemoteSiteAttribute Is Nothing Then
                    If oRemoteSiteAttribute.Value = "1" Then
                        bRealRemoteSite = True
                    End If
                End If
            End If
        End If

        Return bRealRemoteSite
    End Function

    ''' <summary>
    ''' Decides whether a batch check applies. A CurrentVersion below 8 always requires it.
    ''' Otherwise the "Standard" architecture requires it, "SQL-Server" requires it only when
    ''' BatchStorageOption is false, and any other architecture does not. When the answer is True it
    ''' also sets IsDatabaseInstalled on the config object.
    ''' </summary>
    Private Function DBMSRequiresBatchCheck() As Boolean
        Dim bRequiresBatchCheck As Boolean = False
        Dim dorvolinCfg As Object

        ' Created before the version test, so a failure to create the COM object throws to the
        ' caller even when the version value is unparsable.
        dorvolinCfg = CreateObject("ObroVia.DorvolinConfig")
        Dim strMessage As String = String.Empty
        Dim strVersion As String

        Dim nVersion As Double

        ' Parsed with the current culture's number format. A missing or non-numeric value returns
        ' False at once.
        If Not (Double.TryParse(ReadRegStringValue(cm_strKCRegKey, "CurrentVersion"), nVersion)) Then
            Return False
        End If

        If (nVersion < 8) Then
            bRequiresBatchCheck = True
        ElseIf (dorvolinCfg Is Nothing) Then
        Else
            Dim sDbArchitecture As String = dorvolinCfg.DataArchitecture

            ' The True argument makes the comparison ignore case, so "standard" and "STANDARD"
            ' both match.
            If (String.Compare(sDbArchitecture, "Standard", True) = 0) Then
                bRequiresBatchCheck = True
            ElseIf (String.Compare(sDbArchitecture, "SQL-Server", True) = 0) Then
                ' Late-bound property. A True storage option means no batch check is needed.
                bRequiresBatchCheck = Not dorvolinCfg.BatchStorageOption
            End If
        End If

        ' A config object without IsDatabaseInstalled raises MissingMemberException through late
        ' binding, which is ignored; the computed answer is still returned.
        Try
            If bRequiresBatchCheck Then
                If Not (dorvolinCfg Is Nothing) Then
                    If Not dorvolinCfg.IsDatabaseInstalled Then
                        dorvolinCfg.IsDatabaseInstalled = True
                    End If
                End If
            End If
        Catch exc As System.MissingMemberException
        End Try

        Return bRequiresBatchCheck
    End Function

    ''' <summary>
    ''' Overwrites destinationFileName with sourceFileName. It clears the read-only bit and deletes
    ''' any existing target first; a delete failure is only logged. It then makes up to five copy
    ''' attempts one second apart. A positive CopyFile result ends the loop. An exception on the
    ''' fifth attempt is rethrown, but a zero result on the fifth attempt ends the loop without an
    ''' error.
    ''' </summary>
    Private Sub ReplaceFile(ByVal sourceFileName As String, ByVal destinationFileName As String)
        If (File.Exists(destinationFileName)) Then
            SetFileWritable(destinationFileName)
            Try
                File.Delete(destinationFileName)
            Catch exc As Exception
                AppendToLog($"ReplaceFile: Error: {exc.Message}{Environment.NewLine}{exc.StackTrace}")
            End Try
        End If

        Dim nMaxAttemptsCount As Int16 = 5
        For i As Int16 = 1 To nMaxAttemptsCount
            Try

                ' CopyFile throws GetLastWin32Error is there are issues with the copy.  If copy fails return value is 0
                ' Using this method as (unlike CopyFileEx) it can be forced to overwrite and it does not create
                ' zero byte files if it fails.
                If Win32Wrapper.CopyFile(sourceFileName, destinationFileName, 0) > 0 Then
                    Exit For
                End If
            Catch exc As Exception
                AppendToLog($"ReplaceFile: {i} - Copy '{sourceFileName}' to '{destinationFileName}' warning:")
                AppendToLog($"ReplaceFile: {exc.Message}{Environment.NewLine}{exc.StackTrace}")

                ' A bare Throw keeps the original exception and stack for the caller, such as
                ' CopyDirectory.
                If i = nMaxAttemptsCount Then
                    Throw
                End If
            End Try
            ' Reached only after a failed attempt, because success leaves the loop with Exit For.
            Thread.Sleep(1000)
        Next
    End Sub

    ''' <summary>
    ''' Clears only the ReadOnly bit and keeps every other attribute. A missing file is ignored, and
    ''' failures are only logged.
    ''' </summary>
    Private Sub SetFileWritable(ByVal strFileName As String)
        If File.Exists(strFileName) Then
            Dim fileAttributes As FileAttributes = FileAttributes.Normal

            Try
                fileAttributes = File.GetAttributes(strFileName)
                ' remove "ReadOnly" attribute
                fileAttributes = fileAttributes And (Not FileAttributes.ReadOnly)

                File.SetAttributes(strFileName, fileAttributes)
            Catch exc As Exception
                AppendToLog($"SetFileWritable: strFileName: {strFileName}")
                AppendToLog($"Error: {exc.Message}{Environment.NewLine}{exc.StackTrace}")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recursively copies files matching searchPattern from strSourceDir into strDestDir,
    ''' overwriting them through ReplaceFile. It returns the number of matching files found at every
    ''' level. For example, 2 top-level files plus 3 in one subfolder returns 5. A missing source
    ''' returns 0 and creates nothing. Every subdirectory is visited and created in the destination
    ''' even when it holds no matching file.
    ''' </summary>
    Private Function CopyDirectory(ByVal strSourceDir As String, ByVal strDestDir As String, Optional ByVal searchPattern As String = "*.*") As Integer
        If System.IO.Directory.Exists(strSourceDir) = False Then
            Return 0
        End If

        Dim di As DirectoryInfo = New DirectoryInfo(strSourceDir)

        If Not Directory.Exists(strDestDir) Then
            Directory.CreateDirectory(strDestDir)
        End If

        Dim fPath As String

        Dim theFiles As FileInfo() = New FileInfo(-1) {}
        ' An empty or Nothing pattern falls back to GetFiles(), which lists all files.
        If Not String.IsNullOrEmpty(searchPattern) Then
            theFiles = di.GetFiles(searchPattern)
        Else
            theFiles = di.GetFiles()
        End If

        ' Counted before copying, so the count is files found, not files copied. A ReplaceFile
        ' failure throws and abandons the whole recursion.
        Dim nCopiedFileCount As Integer = theFiles.Length

        Dim nextFile As FileInfo
        For Each nextFile In theFiles
            fPath = Path.Combine(strDestDir, nextFile.Name)
            ReplaceFile(nextFile.FullName, fPath)
        Next
        Dim nextDI As DirectoryInfo
        For Each nextDI In di.GetDirectories
            nCopiedFileCount += CopyDirectory(nextDI.FullName, Path.Combine(strDestDir, nextDI.Name), searchPattern)
        Next
        Return nCopiedFileCount
    End Function

    ''' <summary>
    ''' Writes a string value to an existing HKLM key only; the key is never created. Returns False
    ''' when the key is missing.
    ''' </summary>
    Private Function WriteRegStringValue(ByVal strRegKey As String, ByVal strSubkey As String, ByVal strValue As String) As Boolean
        Dim rkCurrentKey As Microsoft.Win32.RegistryKey
        rkCurrentKey = Registry.LocalMachine.OpenSubKey(strRegKey, True)

        If Not rkCurrentKey Is Nothing Then
            rkCurrentKey.SetValue(strSubkey, strValue)
            rkCurrentKey.Close()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Like WriteRegStringValue but with an explicit value kind. SetValue throws if oValue cannot
    ''' be stored as that kind.
    ''' </summary>
    Private Function WriteRegValue(ByVal strRegKey As String, ByVal strSubkey As String, ByVal oValue As Object, ByVal valueKind As RegistryValueKind) As Boolean
        Dim rkCurrentKey As RegistryKey
        rkCurrentKey = Registry.LocalMachine.OpenSubKey(strRegKey, True)

        If Not rkCurrentKey Is Nothing Then
            rkCurrentKey.SetValue(strSubkey, oValue, valueKind)
            rkCurrentKey.Close()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Passing False to DeleteValue makes an absent value a no-op, so True means only that the key
    ''' exists. False means the key is missing.
    ''' </summary>
    Private Function DeleteRegValue(ByVal strRegKey As String, ByVal strSubkey As String) As Boolean
        Dim rkCurrentKey As Microsoft.Win32.RegistryKey
        rkCurrentKey = Registry.LocalMachine.OpenSubKey(strRegKey, True)

        If Not rkCurrentKey Is Nothing Then
            rkCurrentKey.DeleteValue(strSubkey, False)
            rkCurrentKey.Close()
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns Nothing when the key or the value is missing. A non-string value goes through CType;
    ''' for example, a DWORD 1 becomes "1".
    ''' </summary>
    Private Function ReadRegStringValue(ByVal strRegKey As String, ByVal strSubkey As String) As String
        Dim strRegValue As String = Nothing
        Dim rkCurrentKey As Microsoft.Win32.RegistryKey
        rkCurrentKey = Registry.LocalMachine.OpenSubKey(strRegKey)
        If Not rkCurrentKey Is Nothing Then
            strRegValue = CType(rkCurrentKey.GetValue(strSubkey), String)
            rkCurrentKey.Close()
        End If
        Return strRegValue
    End Function

    ''' <summary>
    ''' Returns the raw value object, or Nothing when the key or value is missing. Callers check its
    ''' kind and content themselves.
    ''' </summary>
    Private Function ReadRegValue(ByVal strRegKey As String, ByVal strSubkey As String) As Object
        Dim oValue As Object = Nothing

        Dim rkCurrentKey As RegistryKey
        rkCurrentKey = Registry.LocalMachine.OpenSubKey(strRegKey)

        If Not rkCurrentKey Is Nothing Then
            oValue = rkCurrentKey.GetValue(strSubkey)
            rkCurrentKey.Close()
        End If

        Return oValue
    End Function

    ''' <summary>
    ''' Parses the command line again on each call. Without /logfile it uses "&lt;assembly
    ''' name&gt;.log" in the temp folder.
    ''' </summary>
    Private Function GetLogfilePathFromCommandLine() As String
        Dim strLogFilePath As String = ReadCmdLineOption("logfile")

        If String.IsNullOrEmpty(strLogFilePath) Then
            strLogFilePath = Path.Combine(Path.GetTempPath(), $"{System.Reflection.Assembly.GetExecutingAssembly().GetName().Name}.log")
        End If

        Return strLogFilePath
    End Function

    ''' <summary>
    ''' Returns the value of /name or -name followed by ':' or '='. The value is either
    ''' double-quoted, which allows spaces, or runs up to the next space. For example,
    ''' /logfile="C:\My Logs\a.log" gives C:\My Logs\a.log and -programdir=C:\App gives C:\App. The
    ''' match ignores case, and the first occurrence wins. A missing or empty value returns an empty
    ''' string.
    ''' </summary>
    Private Function ReadCmdLineOption(ByVal strOption As String) As String
        Dim strGroupValue As String = "value"
        ' The option name is inserted into the pattern as is, so the names passed here are plain
        ' words without regex metacharacters.
        Dim strPattern As String = $"[/-]{strOption}[:=](""(?<{strGroupValue}>.*?)""|(?<{strGroupValue}>[^ ]*))"
        Dim oMatch As Match = Regex.Match(Command(), strPattern, RegexOptions.IgnoreCase)

        Dim strValue As String = String.Empty
        If oMatch.Success And Not String.IsNullOrEmpty(oMatch.Groups(strGroupValue).Value) Then
            strValue = oMatch.Groups(strGroupValue).Value
        End If

        Return strValue
    End Function

    ' Writes info about raised exception to a log file. To distinct different sources of
    ' exceptions, "strType" parameter is printed.
    Private Sub PrintExceptionToLog(ByVal strType As String, ByRef oException As Exception)
        Dim strLogFile As String = GetLogfilePathFromCommandLine()
        Try
            Using writer As StreamWriter = System.IO.File.AppendText(strLogFile)
                writer.WriteLine("Status: " & strType)
                writer.WriteLine(oException.Message)
                writer.WriteLine(Environment.StackTrace)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AppendToLog(ByVal strSubject As String, Optional ByVal bWarning As Boolean = False)
        Dim strLogFile As String = GetLogfilePathFromCommandLine()
        Dim strLogTime As String

        Try
            Using writer As StreamWriter = System.IO.File.AppendText(strLogFile)
                If bWarning Then
                    strLogTime = $"{System.DateTime.Now.ToString("MM/dd/yyyy HH:mm:ss.f")}, {m_oFileVersionInfo.FileVersion.ToString()} WARNING: {strSubject}"
                Else
                    strLogTime = $"{System.DateTime.Now.ToString("MM/dd/yyyy HH:mm:ss.f")}, {m_oFileVersionInfo.FileVersion.ToString()} INFO: {strSubject}"
                End If


                writer.WriteLine(strLogTime)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Looks up "&lt;assembly name&gt;.&lt;resource&gt;" first. If that is absent, it takes the
    ''' first manifest resource whose name ends with strResourceName, such as one inside a Resources
    ''' folder. Returns Nothing when neither is found.
    ''' </summary>
    Private Function GetEmbeddedResourceStream(ByVal strResourceName As String) As Stream
        Dim assEXE As Assembly = System.Reflection.Assembly.GetExecutingAssembly

        Dim strDLLResourcePath As String = $"{assEXE.GetName().Name}.{strResourceName}"
        Dim strmResource As Stream = assEXE.GetManifestResourceStream(strDLLResourcePath)
        ' We could not find file. Lets try on the lower layer
        If (strmResource Is Nothing) Then
            For Each strRes As String In assEXE.GetManifestResourceNames()
                If strRes.EndsWith(strResourceName) Then
                    strmResource = assEXE.GetManifestResourceStream(strRes)
                    Exit For
                End If
            Next
        End If

        Return strmResource
    End Function

    ''' <summary>
    ''' Starts the program, waits without a time limit for it to exit, logs the exit code and
    ''' returns it. A failure to start throws to the caller. UseShellExecute is False because
    ''' CreateNoWindow takes effect only without the shell.
    ''' </summary>
    Private Function Execute(ByVal strFilePath As String, ByVal strArguments As String, ByVal strWorkingDir As String, Optional ByVal bShowWindow As Boolean = False) As Integer
        Dim nExitCode As Integer = 0

        AppendToLog($"Executing [{strFilePath}] at [{strWorkingDir}] directory with arguments [{strArguments}]...")

        Dim objExec As New Process

        objExec.StartInfo.FileName = strFilePath
        objExec.StartInfo.Arguments = strArguments
        objExec.StartInfo.UseShellExecute = False
        objExec.StartInfo.RedirectStandardOutput = False
        objExec.StartInfo.WorkingDirectory = strWorkingDir
        If Not bShowWindow Then
            objExec.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            objExec.StartInfo.CreateNoWindow = True
        End If

        objExec.Start()
        objExec.WaitForExit()

        nExitCode = objExec.ExitCode
        AppendToLog($"Program was executed with exit code {nExitCode}")

        Return nExitCode
    End Function
    ''' <summary>
    ''' Deletes the whole subkey tree, from HKCU by default or from HKLM when bHKCU is False. A
    ''' missing subkey is ignored unless throwOnMissingSubKey is True.
    ''' </summary>
    Private Sub DeleteRegistrySubKeyTree(ByVal strSubkey As String, Optional ByVal bHKCU As Boolean = True, Optional throwOnMissingSubKey As Boolean = False)
        If bHKCU Then
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(strSubkey, throwOnMissingSubKey)
        Else
            Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(strSubkey, throwOnMissingSubKey)
        End If
    End Sub

    ''' <summary>
    ''' Copies every value, with its kind, from an HKLM source key to an HKLM target, then recurses
    ''' into each subkey. The target is created if missing. Existing target values are overwritten
    ''' and extra ones are kept. A missing source does nothing.
    ''' </summary>
    Private Sub CopyRegistryTree(ByVal strSourceRegKey As String, ByVal strTargetRegKey As String, _
      ByVal oExcludes As Dictionary(Of String, Boolean))

        Dim rkCurrentKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strSourceRegKey)
        If (rkCurrentKey) Is Nothing Then Exit Sub

        Dim rkCurrentKeyClone As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(strTargetRegKey, True)
        If IsNothing(rkCurrentKeyClone) Then
            rkCurrentKeyClone = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(strTargetRegKey, RegistryKeyPermissionCheck.ReadWriteSubTree)
        End If

        ' Exclusion keys use only the last segment of the source key, e.g. "3.0\ServerPath". The
        ' same entry therefore also excludes that value in any deeper subkey whose name is 3.0.
        ' With no backslash, LastIndexOf returns -1 and the whole name is used.
        Dim strLastSourceRegKeyValue As String = strSourceRegKey.Substring(strSourceRegKey.LastIndexOf("\") + 1)

        ' according to the "using" rule, these objects must be disposed
        Using (rkCurrentKeyClone)
            Using (rkCurrentKey)
                ' copy key values 
                Dim strNames() As String = rkCurrentKey.GetValueNames()
                Dim strSubKeyNames() As String = rkCurrentKey.GetSubKeyNames()
                Dim valueKind As RegistryValueKind
                Dim oValue As Object
                Dim bExcludeCurrent As Boolean = False
                For Each strCurrentValue As String In strNames
                    bExcludeCurrent = False
                    If Not IsNothing(oExcludes) AndAlso oExcludes.ContainsKey($"{strLastSourceRegKeyValue}\{strCurrentValue}") Then
                        bExcludeCurrent = True
                    End If
                    If Not bExcludeCurrent Then
                        valueKind = rkCurrentKey.GetValueKind(strCurrentValue)
                        oValue = rkCurrentKey.GetValue(strCurrentValue)
                        ' GetValue without options returns REG_EXPAND_SZ data with environment
                        ' variables already expanded, and that expanded text is written back under
                        ' the original kind.
                        rkCurrentKeyClone.SetValue(strCurrentValue, oValue, valueKind)
                    End If
                Next

                ' recursively call this for each subkey
                For Each strSubKey As String In strSubKeyNames
                    ' current subkey regkey to be copied
                    Dim strCurrentSubkey As String = $"{strSourceRegKey}\{strSubKey}"

                    ' destination regkey for this backup
                    Dim strSubkeyTarget As String = $"{strTargetRegKey}\{strSubKey}"

                    CopyRegistryTree(strCurrentSubkey, strSubkeyTarget, oExcludes)
                Next
            End Using
        End Using
    End Sub

    <System.Security.SecuritySafeCritical()>
    Private Function RegAsm() As Integer
        Dim REGASM_RELPATH As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full"
        Dim REGASM_RELPATH_CLIENT As String = "SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Client"
        Dim REGASM_INSTALLPATH As String = "InstallPath"
        Dim strRegasmExe As String
        Try
            Dim strUnregister = ReadCmdLineOption("Unregister")
            Dim bUnregister As Boolean = False
            ' True when /Unregister's value occurs, ignoring case, inside "True|Yes|1". For
            ' example, "yes" and "1" give True and "0" gives False. An empty value gives False.
            bUnregister = Not (String.IsNullOrEmpty(strUnregister) OrElse ("True|Yes|1".IndexOf(strUnregister, System.StringComparison.CurrentCultureIgnoreCase) < 0))
            ' A missing ServerPath yields Nothing, so the Contains call below throws and the
            ' action logs the error and returns 0 without registering anything.
            Dim strServerPath As String = ReadRegStringValue(cm_strKCRegKey, "ServerPath")
            Dim strMachineName As String = Environment.MachineName

            AppendToLog($"ServerPath: [{strServerPath}], MachineName: [{strMachineName}], Unregister:[{strUnregister}:{bUnregister}]")
            If (strServerPath.Contains(strMachineName)) Then
            End If

            strRegasmExe = ReadRegStringValue(REGASM_RELPATH, REGASM_INSTALLPATH)

            If String.IsNullOrEmpty(strRegasmExe) Then
                strRegasmExe = ReadRegStringValue(REGASM_RELPATH_CLIENT, REGASM_INSTALLPATH)
            End If

            If (Not String.IsNullOrEmpty(strRegasmExe)) Then
                ' Spaces and backslashes are trimmed from both ends, so "C:\Fw\" becomes "C:\Fw"
                ' before "\RegAsm.exe" is appended.
                strRegasmExe = strRegasmExe.Trim(" \".ToCharArray)
            End If

            strRegasmExe = $"{strRegasmExe}\RegAsm.exe"

            If Not File.Exists(strRegasmExe) Then
                AppendToLog($"[{strRegasmExe}] is not exist.")
                Return 0
            End If

            Dim strExePath As String = ReadRegStringValue(cm_strKCRegKey, "ExePath")
            Dim strstreTxtModuleStream As Stream = GetEmbeddedResourceStream("RegAsm.txt")

            If strstreTxtModuleStream Is Nothing Then
                AppendToLog($"Embedded [{"RegAsm.txt"}] is not exist.")
                Return 0
            End If

            Using strmReader As New StreamReader(strstreTxtModuleStream)
                ' Peek returns -1 at end of stream, which ends the loop.
                While strmReader.Peek >= 0
                    Dim strLine As String = strmReader.ReadLine()
                    strLine = strLine.Trim()

                    If Not String.IsNullOrEmpty(strLine) Then
                        Dim strDllFile As String = $"{strExePath}\{strLine}"
                        ' /codebase Set the code base in the registry
                        ' /tlb:<filename> Export the assembly to the specified type library and register it
                        ' /silent Silent mode.  Prevents displaying of success messages

                        If Not bUnregister Then
                            AppendToLog($"Registering [{strLine}] ...")
                            'Call RegAsm command line to register each registration file.
                            Execute(strRegasmExe, $"""{strDllFile}"" /codebase /tlb /silent", strExePath, False)
                        Else
                            AppendToLog($"UnRegistering [{strLine}] ...")
                            ' Every ".dll" in the path is replaced, case-sensitively. For example,
                            ' "C:\App\A.dll" gives "C:\App\A.tlb".
                            Dim strTblFile As String = strDllFile.Replace(".dll", ".tlb")
                            ' Lines containing ".Interop" are unregistered without the /tlb
                            ' option.
                            If Not strLine.Contains(".Interop") Then
                                AppendToLog($"UnRegistering [{strDllFile}] and [{strTblFile}] ...")
                                Execute(strRegasmExe, $"""{strDllFile}"" /tlb:""{strTblFile}"" /unregister /silent", strExePath, False)
                            Else
                                AppendToLog($"UnRegistering [{strDllFile}] ...")
                                Execute(strRegasmExe, $"""{strDllFile}"" /unregister /silent", strExePath, False)
                            End If
                        End If
                    End If
                End While
            End Using

            Return 0
        Catch exc As Exception
            PrintExceptionToLog("RegisterAssemblies error:", exc)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Only logs the installtype, upgrade, uilevel and auto options, and always returns 0.
    ''' </summary>
    Private Function PatchActions() As Integer

        Try
            Dim strType As String = ReadCmdLineOption("installtype")
            Dim strIsUpgrade As String = ReadCmdLineOption("upgrade")
            Dim strUILevel As String = ReadCmdLineOption("uilevel")
            Dim strAuto As String = ReadCmdLineOption("auto")
            AppendToLog($"PatchActions(): installtype: [{strType}], upgrade: [{strIsUpgrade}], uilevel: [{strUILevel}], auto: [{strAuto}]. Nothing to do for major product patch!")
        Catch exc As Exception
            PrintExceptionToLog("DoingPatchActions error:", exc)
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Prepares the reporting client. It creates the Log and Configuration folders under the common
    ''' application data folder and copies ExePath\config2.xml into Configuration. It then writes
    ''' Reporting.ini into ExePath and runs the client tool against that INI. An existing
    ''' config2.xml in Configuration means the setup was already done, so the method returns 0
    ''' before any of the later steps.
    ''' </summary>
    Private Function ConfigReporting() As Integer

        Dim APPLICATIONNAME As String = "Common"
        Dim CONFIGCLIENTEXENAME As String = "Galtarix.Reporting.Configuration.Client.exe"
        Dim INIFILE As String = "Reporting.ini"
        Dim CONFIG2FILE As String = "config2.xml"
        Dim CONFIGCLIENTLOG As String = "Log"
        Dim CONFIGCLIENTCONFIG As String = "Configuration"

        Try

            'Get locations of KC datafiles.
            Dim strServerPath As String = ReadRegStringValue(cm_strKCRegKey, "ServerPath")
            Dim strExePath As String = ReadRegStringValue(cm_strKCRegKey, "ExePath")

            'Create the local datafiles ".... \Galtarix\Reporting\Client\..."
            Dim strReportingDir As String = $"{Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)}\Galtarix\Reporting\Client\{CONFIGCLIENTLOG}"
            If Not Directory.Exists(strReportingDir) Then
                Directory.CreateDirectory(strReportingDir)
            End If
            strReportingDir = $"{Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)}\Galtarix\Reporting\Client\{CONFIGCLIENTCONFIG}"
            If Not Directory.Exists(strReportingDir) Then
                Directory.CreateDirectory(strReportingDir)
            End If

            'Copy default configuration file to local user area if not exists.
            Dim strLocalFilename As String = $"{strExePath}\{CONFIG2FILE}"
            Dim strUDFilename As String = $"{strReportingDir}\{CONFIG2FILE}"

            If File.Exists(strUDFilename) Then
                AppendToLog($"Reporting configuration file [{strUDFilename}] exist. Reporting platform might have been configured.")
                Return 0
            Else
                ' Copy without overwrite. The existence check above guarantees the target is
                ' absent, so this throws only when the source is missing or the write fails.
                File.Copy(strLocalFilename, strUDFilename)
            End If

            'Create INI file for configure client tool
            Dim strINIFilename As String = $"{strExePath}\{INIFILE}"
            ' Overwrites any existing INI. LOCATION points at ServerPath\Config and WSAURL is left
            ' empty.
            Using strmINITextWriter As New StreamWriter(strINIFilename)
                strmINITextWriter.WriteLine("[Settings]")
                strmINITextWriter.WriteLine("ID=" & APPLICATIONNAME)
                strmINITextWriter.WriteLine($"LOCATION={strServerPath}\Config")
                strmINITextWriter.WriteLine("WSAURL=")
            End Using
            AppendToLog($"Reporting.INI is written to [{strINIFilename}]")

            'call configure client tool
            AppendToLog($"Executing {CONFIGCLIENTEXENAME} at [{strExePath}] directory")
            ' Only a negative exit code is treated as failure; a positive non-zero code passes.
            ' The relative INI name resolves because the working directory is ExePath, where the
            ' INI was just written.
            If Execute($"{strExePath}\{CONFIGCLIENTEXENAME}", $"/INI=Reporting.ini /SILENT /LOG=Reporting.log", strExePath) < 0 Then
                AppendToLog($"Reporting configuration client has failed to apply setting for reporting client platform. Further information can be found in Reporting.log. Please run the command [{strExePath}\{CONFIGCLIENTEXENAME} /INI=Reporting.ini /SILENT /LOG=Reporting.log] at [{strExePath}] to config reporting client platform again.", True)
            End If

            'Exit success
            Return 0
        Catch exc As Exception
            PrintExceptionToLog("Configures Reporting error:", exc)
        End Try
        Return 0
    End Function

    ''' <summary>
    ''' Temp path without its trailing backslash, so callers can append "\name" without doubling
    ''' separators.
    ''' </summary>
    Private Function GetProfileTempPath() As String
        Return Path.GetTempPath().TrimEnd("\".ToCharArray)
    End Function

    Private Function GetBackupFlagFileName() As String
        ' Fixed file name in the temp folder. The restore finds the flag only when it runs with
        ' the same temp path as the backup did.
        Return Path.Combine(GetProfileTempPath(), "MSI_UpgradeB1B72A97EF3D.ini")
    End Function

    ''' <summary>
    ''' Appends a line, or raw text when bNewLine is False. Does nothing when strFileName is empty.
    ''' </summary>
    Private Sub AppendText(ByVal strFileName As String, ByVal strSubject As String, Optional ByVal bNewLine As Boolean = True)
        If Not String.IsNullOrEmpty(strFileName) Then
            Using writer As StreamWriter = File.AppendText(strFileName)
                If bNewLine Then
                    writer.WriteLine(strSubject)
                Else
                    writer.Write(strSubject)
                End If
            End Using
        End If
    End Sub

    <System.Security.SecuritySafeCritical()>
    Private Function BackupForUpgrade() As Integer
        AppendToLog($"BackupForUpgrade entering...")
        Try

            'Copy the registries into a new key so that it wont be over written.
            Dim strExcludes As Dictionary(Of String, Boolean) = New Dictionary(Of String, Boolean)
            ' Keys carry the "3.0\" prefix because CopyRegistryTree matches exclusions against the
            ' source key's last segment. These location and version values stay out of the copied
            ' tree; ExePath, ServerPath, LocalPath and CurrentVersion are recorded separately
            ' below, and AppTitle is not recorded.
            strExcludes.Add("3.0\LocalPath", True)
            strExcludes.Add("3.0\ServerPath", True)
            strExcludes.Add("3.0\AppTitle", True)
            strExcludes.Add("3.0\ExePath", True)
            strExcludes.Add("3.0\CurrentVersion", True)
            CopyRegistryTree(cm_strKCRegKey, $"{cm_strKCSetupRegKey}\3.0", strExcludes)

            ' Retrieve ACIService enanement state
            ' Registry key path: HKEY_LOCAL_MACHINE\Software\Galtarix Image Products\Ascent Capture Service\ACIS\ACI Service
            ' Sub key          : Enabled

            Dim oAcisCurrentState As Object = Nothing
            ' Nothing when the service key or its Enabled value is missing; the ACIS steps are
            ' then skipped.
            oAcisCurrentState = ReadRegValue($"{cm_strKCSRegKey}\ACIS\ACI Service", "Enabled")

            ' Get AcisCfg.exe path
            Dim strExePath As String = ReadRegStringValue(cm_strKCRegKey, "ExePath")

            If Not IsNothing(oAcisCurrentState) Then
                ' Back up previous ACIS state
                WriteRegValue(cm_strKCSetupRegKey, "ACIEnabled", oAcisCurrentState, RegistryValueKind.DWord)
                ' kill ACIS service
                If oAcisCurrentState.ToString().Equals("1") Then ' ACIS is currently enabled
                    Execute($"{strExePath}\AcisCfg.exe", $"/d /s", strExePath, False)
                End If
            End If

            ' create an assembly length file and append the C++ module
            ' Build a file stream and reconstruct the C++ EXE module into that
            AppendToLog($"Extracting {"DummyApp.exe"} for services...")

            Dim strstreCppModuleStream As Stream = GetEmbeddedResourceStream("DummyApp.exe")

            ' A missing resource is only logged. The BinaryReader constructor below then throws on
            ' Nothing, so the outer catch skips all the remaining backup steps.
            If strstreCppModuleStream Is Nothing Then
                AppendToLog($"Embedded [{"DummyApp.exe"}] is not exist.")
            End If

            Dim strDummyApp As String = $"{strExePath}\DummyApp.exe"

            ' Create the new, empty data file.
            Using brTemp As New BinaryReader(strstreCppModuleStream)
                ' 10 × 1024 = 10240-byte buffer. The loop copies chunks until Read returns 0 at
                ' the end of the resource.
                Const chunk As Integer = 10 * 1024
                Dim b() As Byte
                ReDim b(chunk - 1)

                Dim totalBytesRead As Integer = 0
                ' FileMode.Create truncates any existing DummyApp.exe in ExePath.
                Using bwTemp As New BinaryWriter(File.Open(strDummyApp, FileMode.Create))
                    Do
                        totalBytesRead = brTemp.Read(b, 0, b.Length)
                        If totalBytesRead > 0 Then bwTemp.Write(b, 0, totalBytesRead)
                    Loop Until totalBytesRead = 0
                End Using
            End Using

            'Stop all services
            AppendToLog($"Stopping all services...")
            Dim strRestartUtilExe As String = $"{strExePath}\KCRestartUtil.exe"
            ' Services are stopped only when the restart utility is present in ExePath.
            If File.Exists(strRestartUtilExe) Then
                Execute(strRestartUtilExe, $"/StopAll", strExePath, False)
            End If

            ' For each name, ExePath\<name>.exe is overwritten with the extracted executable, or
            ' created if it was absent, and <name>.exe.config is deleted. A copy that throws after
            ' five attempts ends the backup through the outer catch.
            Dim strServices As String() = {"Ocr", "Fp", "Release", "DorvolinPdf", "ACXMLAI", "ACIRsa"}
            Dim strServiceExeFile As String = String.Empty
            Dim strServiceExeConfigFile As String = String.Empty

            Dim strstringR As String
            For Each strstringR In strServices
                strServiceExeFile = $"{strExePath}\{strstringR}.exe"

                ReplaceFile(strDummyApp, strServiceExeFile)

                strServiceExeConfigFile = $"{strExePath}\{strstringR}.exe.config"
                If File.Exists(strServiceExeConfigFile) Then
                    SetFileWritable(strServiceExeConfigFile)
                    File.Delete(strServiceExeConfigFile)
                End If
            Next

            ' The extracted executable is removed once every service file has been replaced.
            File.Delete(strDummyApp)

            'Back up configuration datafiles for other services.
            Dim strTempPath As String = GetProfileTempPath()
            Dim strServerPath As String = ReadRegStringValue(cm_strKCRegKey, "ServerPath")
            Dim strLocalPath As String = ReadRegStringValue(cm_strKCRegKey, "LocalPath")
            Dim strCurrentVersion As String = ReadRegStringValue(cm_strKCRegKey, "CurrentVersion")
            ' For example, a temp path of C:\Temp and CurrentVersion "8.0" give
            ' C:\Temp\Capture8.0.
            Dim strBackup As String = $"{strTempPath}\Capture{strCurrentVersion}"
            Dim strConfigPath As String = $"{strServerPath}\Config"

            Dim strSharedScannerProfilesPath As String = $"{strServerPath}\SharedScannerProfiles"

            Dim strReservedPath As String = $"{strLocalPath}\Reserved"
            Dim strScannerProfilesPath As String = $"{strLocalPath}\ScannerProfiles"
            Dim strScriptsPath As String = $"{strLocalPath}\Scripts"

            AppendToLog($"Backing up {strConfigPath} to {strBackup}...")

            CopyDirectory(strConfigPath, $"{strBackup}\Config", "*.*")
            ' These counts decide what gets recorded. A folder that is missing or has no files
            ' gets no registry entry, so the restore skips it.
            Dim nFileCopied As Integer = CopyDirectory(strSharedScannerProfilesPath, $"{strBackup}\SharedScannerProfiles", "*.*")
            Dim nFileCopiedReserved As Integer = CopyDirectory(strReservedPath, $"{strBackup}\Reserved", "*.*")
            Dim nFileCopiedProfile As Integer = CopyDirectory(strScannerProfilesPath, $"{strBackup}\ScannerProfiles", "*.*")
            Dim nFileCopiedScript As Integer = CopyDirectory(strScriptsPath, $"{strBackup}\Scripts", "*.*")

            'Such flag file will be used as the indicator of restore phase in revert/patch repair scenario.
            Dim strFlagFilename As String = GetBackupFlagFileName()

            ' The flag file's only content is the "[MSI_Upgrade]" section line. Its existence is
            ' what RestoreFromUpgrade checks.
            Using writer As StreamWriter = New StreamWriter(strFlagFilename)
                writer.WriteLine($"[{cm_strMsiUpgrade}]")
            End Using

            WriteRegStringValue(cm_strKCSetupRegKey, "FlagFile", strFlagFilename)
            WriteRegStringValue(cm_strKCSetupRegKey, "Backup", strBackup)
            WriteRegStringValue(cm_strKCSetupRegKey, "Config", strConfigPath)
            WriteRegStringValue(cm_strKCSetupRegKey, "ExePath", strExePath)
            WriteRegStringValue(cm_strKCSetupRegKey, "ServerPath", strServerPath)
            WriteRegStringValue(cm_strKCSetupRegKey, "LocalPath", strLocalPath)
            WriteRegStringValue(cm_strKCSetupRegKey, "PreviousVersion", strCurrentVersion)
            If nFileCopied > 0 Then
                WriteRegStringValue(cm_strKCSetupRegKey, "SharedScannerProfiles", strSharedScannerProfilesPath)
            End If
            If nFileCopiedReserved > 0 Then
                WriteRegStringValue(cm_strKCSetupRegKey, "LocalReserved", strReservedPath)
            End If
            If nFileCopiedProfile > 0 Then
                WriteRegStringValue(cm_strKCSetupRegKey, "LocalScannerProfiles", strScannerProfilesPath)
            End If
            If nFileCopiedScript > 0 Then
                WriteRegStringValue(cm_strKCSetupRegKey, "LocalScripts", strScriptsPath)
            End If
            AppendToLog($"BackupForUpgrade exit.")

        Catch exc As Exception
            AppendToLog($"Error: {exc.Message}{Environment.NewLine}{exc.StackTrace}")
            AppendToLog($"BackupForUpgrade exit with error(s).")
        End Try
        Return 0
    End Function


    <System.Security.SecuritySafeCritical()>
    Private Function RestoreFromUpgrade() As Integer
        AppendToLog($"RestoreFromUpgrade entering...")

        Try
            ' No exclusions are passed; the excluded values were never backed up, so the current
            ' ones stay as they are.
            CopyRegistryTree($"{cm_strKCSetupRegKey}\3.0", cm_strKCRegKey, Nothing)
            ' Runs only after a successful copy, because a throw skips it. A missing subtree is
            ' ignored because throwOnMissingSubKey is False.
            DeleteRegistrySubKeyTree($"{cm_strKCSetupRegKey}\3.0", False, False)
            ' /InstallDir takes precedence over the registry ExePath. The value is only logged.
            Dim strExePath As String = ReadCmdLineOption("InstallDir")
            If String.IsNullOrEmpty(strExePath) Then
                strExePath = ReadRegStringValue(cm_strKCRegKey, "ExePath")
            End If
            AppendToLog($"Install Dir [{strExePath}]")

            Dim strUpgradeINI As String = String.Empty
            ' Without the flag file, only the registry part of the restore runs.
            If File.Exists(GetBackupFlagFileName()) Then
                strUpgradeINI = GetBackupFlagFileName()
            End If
            AppendToLog($"Upgrade INI [{strUpgradeINI}]")

            Dim strBackup As String = String.Empty
            Dim strConfig As String = String.Empty
            Dim strSetupInfoFilename As String = String.Empty

            Dim strServerPath As String = String.Empty
            Dim strLocalPath As String = String.Empty
            If Not String.IsNullOrEmpty(strUpgradeINI) Then

                ' The INI object is used only for logging its text.
                Dim oIniFile As IniFile = New IniFile(strUpgradeINI)

                strBackup = ReadRegStringValue(cm_strKCSetupRegKey, "Backup")
                strConfig = ReadRegStringValue(cm_strKCSetupRegKey, "Config")
                strServerPath = ReadRegStringValue(cm_strKCSetupRegKey, "ServerPath")
                strLocalPath = ReadRegStringValue(cm_strKCSetupRegKey, "LocalPath")

                AppendToLog($"INI content:{Environment.NewLine}[{oIniFile.AsText()}]")
                AppendToLog($"Backup: [{strBackup}]")
                AppendToLog($"Config: [{strConfig}]")
                AppendToLog($"ServerPath: [{strServerPath}]")
                AppendToLog($"LocalPath: [{strLocalPath}]")
                strSetupInfoFilename = Path.Combine(strConfig, "ACConfig.xml")
                Dim strBackupSetupInfoFilename As String = Path.Combine(strBackup, "Config\ACConfig.xml")
                'Replace Config folder
                CopyDirectory(Path.Combine(strBackup, "Config"), Path.Combine(strServerPath, "Config"), "*.*")
                'Copy shared scanner profile
                Dim strSharedScannerProfilesPath As String = ReadRegStringValue(cm_strKCSetupRegKey, "SharedScannerProfiles")
                ' Empty when the backup found no files there, so no copy is attempted.
                If Not String.IsNullOrEmpty(strSharedScannerProfilesPath) Then
                    CopyDirectory(Path.Combine(strBackup, "SharedScannerProfiles"), strSharedScannerProfilesPath, "*.*")
                End If
                'Copy reserved folder
                Dim strReservedPath As String = ReadRegStringValue(cm_strKCSetupRegKey, "LocalReserved")
                If Not String.IsNullOrEmpty(strReservedPath) Then
                    CopyDirectory(Path.Combine(strBackup, "Reserved"), strReservedPath, "*.*")
                End If
                'Copy scanner profiles folder
                Dim strScannerProfilesPath As String = ReadRegStringValue(cm_strKCSetupRegKey, "LocalScannerProfiles")
                If Not String.IsNullOrEmpty(strScannerProfilesPath) Then
                    CopyDirectory(Path.Combine(strBackup, "ScannerProfiles"), strScannerProfilesPath, "*.*")
                End If
                'Copy Script Folder
                Dim strScriptsPath As String = ReadRegStringValue(cm_strKCSetupRegKey, "LocalScripts")
                If Not String.IsNullOrEmpty(strScriptsPath) Then
                    CopyDirectory(Path.Combine(strBackup, "Scripts"), strScriptsPath, "*.*")
                End If

                ' Remove the MSI backup flag file and registry value
                If File.Exists(strUpgradeINI) Then
                    File.Delete(strUpgradeINI)
                End If
                DeleteRegValue(cm_strKCSetupRegKey, "FlagFile")
            End If

            AppendToLog($"RestoreFromUpgrade exit.")

        Catch exc As Exception
            AppendToLog($"RestoreFromUpgrade Error: {exc.Message}{Environment.NewLine}{exc.StackTrace}")
            AppendToLog($"RestoreFromUpgrade exit with error(s).")
        End Try

        ' Always 0, whatever happened during the restore.
        Return 0
    End Function


End Module

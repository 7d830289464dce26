' Drives the utility's application startup and shutdown from its command line.
' OnCreateSplashScreen shows a splash unless a silent switch is present, and OnStartup closes that
' splash whenever startup is cancelled. OnStartupInternal either runs one command-line task
' (install, patch, unpatch, stats cleanup, key reset and others) and returns False so the
' application exits without a main form, or verifies the connection and logs the user in. The
' shared g_oACBoost object is created during startup and cleaned up in OnShutdown. SetCustomKey,
' the server-name helpers and ReadPatchDBSetting share the local log helper for failures.
Imports System.IO
Imports Galtarix.AscentCapture.UserInterface
Imports System.Text.RegularExpressions
Imports Galtarix.RENLETEC.Log
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Xml

Namespace My

''' <summary>
''' ApplicationBase class for Ascent Database Utility on Visual Basic
''' </summary>
Partial Friend Class MyApplication

    ''' <summary>
    ''' Holds the splash form only between OnCreateSplashScreen and CloseSplashScreen. It stays
    ''' Nothing when a silent switch suppressed the splash.
    ''' </summary>
    Private m_oSplashForm As SplashForm

    ''' <summary>
    ''' Every Regex.IsMatch below is evaluated, because And does not short-circuit. Any one matching
    ''' switch suppresses the splash. For example, "/sb" or "-PATCH" both match, case-insensitively.
    ''' </summary>
    Protected Overrides Sub OnCreateSplashScreen()

        Dim bCreateSplashScreen As Boolean = Not Regex.IsMatch(Command(), "[-/]nologo", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]install", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]sb", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]patch", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]unpatch", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]tryexclusive", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]localizationid", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]CleanupStatsData", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]algorithm\b", RegexOptions.IgnoreCase) And _
                                             Not Regex.IsMatch(Command(), "[-/]RegisterODP", RegexOptions.IgnoreCase)
        If (bCreateSplashScreen) Then
            m_oSplashForm = New SplashForm
            ' Auto-close is turned off, so the splash stays open until CloseSplashScreen closes
            ' it.
            m_oSplashForm.EnableAutoClose = False
            m_oSplashForm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Setting the field to Nothing after closing makes a second call do nothing.
    ''' </summary>
    Public Sub CloseSplashScreen()

        If (m_oSplashForm IsNot Nothing) Then
            m_oSplashForm.Close()
            m_oSplashForm = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The base shutdown runs first. g_oACBoost is cleaned up only if startup got far enough to
    ''' create it, which it does not with /patch.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        MyBase.OnShutdown()
        If (g_oACBoost IsNot Nothing) Then
            g_oACBoost.Cleanup()
        End If
    End Sub

    ''' <summary>
    ''' A False result from OnStartup ends the application without showing the main form. The splash
    ''' is closed here on that path, so no failing branch inside OnStartupInternal has to close it
    ''' itself.
    ''' </summary>
    Protected Overrides Function OnStartup(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean

        Dim bResult As Boolean
        bResult = OnStartupInternal(eventArgs)

        If (bResult = False) Then
            CloseSplashScreen()
        End If

        Return bResult

    End Function

    Private Function OnStartupInternal(ByVal eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean

        ' If the base startup refuses, nothing below runs.
        Dim bResult As Boolean = MyBase.OnStartup(eventArgs)

        If (bResult = False) Then
            Return (False)
        End If

        '   Check the command line for /unpatch. If it is there,
        '   do NOT run the splash screen...we will just return
        '   false here without showing the main window.
        If (Regex.IsMatch(Command(), "[-/]unpatch\b", RegexOptions.IgnoreCase) = True) Then
            Return (False)
        End If

        ' Stays False unless UserLogin runs, and the final check returns False on it.
        Dim bLogin As Boolean = False

        '   Check for a /Install or /UnInstall switch for command-line install / uninstall
        '   of an SBU.  I must do this here (rather than wait for later) otherwise Windows
        '   can lock the MDB file.
        '
        If (Regex.IsMatch(Command(), "[-/]workstation\b", RegexOptions.IgnoreCase) = False) Then
            ' Skipped when /workstation is present. When CommandLineInstall reports True, startup
            ' ends after the forced collections below.
            If (CommandLineInstall()) Then
                'Call GC to perform finalization and release of all COM objects.
                'Not performing this sometimes seems to cause problems when we 
                'call rm_reg.dll to configure access to the Jet database (file 
                'locking - all processes cannot complete, Jet hangs).
                GC.Collect()
                ' The collect / wait / collect order matters. The first pass queues finalizers,
                ' the wait runs them, and the second pass reclaims what they released.
                GC.WaitForPendingFinalizers()
                GC.Collect()
                Return (False)
            End If
        End If

        If (Regex.IsMatch(Command(), "[-/]patch\b", RegexOptions.IgnoreCase) = False) Then
            ' The object is created and initialised before any later task runs. It is skipped only
            ' for /patch, which is why OnShutdown checks for Nothing.
            g_oACBoost = New Galtarix.ACSBST.CBst
            g_oACBoost.Init("<bst-init-key>")
        End If
        '   Find the Ascent Capture install directory.
        '
        If (FindCaptureDirectory() = True) Then

            '   -- CleanupStatsData (stats table purge option)
            Dim bNoLogging As Boolean = False
            ' Group 1 is an optional day count, group 2 is nologging or logging, and group 3 is a
            ' y switch. For "/CleanupStatsData 30 /nologging /y" the groups are "30", "nologging"
            ' and "y".
            Dim oMatches As Match = Regex.Match(Command(), "[-\/]CleanupStatsData(?:\s)?(\d+)?(?:\s)?[-\/]?(nologging|logging)?(?:\s)?[-\/]?(y\b)?", RegexOptions.IgnoreCase)
            If (oMatches.Success) Then
                ' Only the word nologging, in any case, turns logging off. A missing group 2
                ' leaves it False.
                bNoLogging = (String.Compare(oMatches.Groups(2).Value, "NOLOGGING", True) = 0)

                Dim nDays As Short
                If (Not String.IsNullOrEmpty(oMatches.Groups(1).Value)) Then
                    ' A day count above 32767 makes Short.Parse throw, because the value must fit
                    ' in a Short.
                    nDays = Short.Parse(oMatches.Groups(1).Value)

                    ' Equals is case-sensitive here, although the regex matched with IgnoreCase.
                    ' So "y" skips the confirmation, while "Y" or an absent switch still shows it.
                    If (Not oMatches.Groups(3).Value.Equals("y")) Then
                        If (DialogResult.Yes <> System.Windows.Forms.MessageBox.Show(My.Resources.SaveChangesPrompt, My.Forms.frmMain.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly, False)) Then
                            ' Answering No, or the default second button, exits without purging.
                            Return False
                        End If
                    End If

                    CleanupStatsData(nDays, bNoLogging)
                Else
                    ' With no day count, the purge uses 7 days with logging. Any logging or y
                    ' switch is then ignored and no prompt is shown.
                    CleanupStatsData(7, False)
                End If
                ' The cleanup is a one-shot task, so the application always exits after it.
                Return False
            End If
            '   -- END of CleanupStatsData --

            '   Launch a normal application, so exit here
            If (Regex.IsMatch(Command(), "[-/]patch\b", RegexOptions.IgnoreCase) = True) Then

                If (Regex.IsMatch(Command(), "[-/]workstation\b", RegexOptions.IgnoreCase) = False) Then
                    ' The PatchDB flag is read once and shared by the backup and both patch calls.
                    ' Reading it also deletes the registry value.
                    Dim bPatchDB As Boolean = ReadPatchDBSetting()
                    ' Schema files are backed up before any database patch and regenerated only
                    ' after both patch steps. This keeps the backup in its pre-patch state.
                    SchemaGenerator.BackupSchemaFiles(bPatchDB)
                    PatchStatisticalDatabases(bPatchDB)
                    PatchDatabases(bPatchDB)
                    SchemaGenerator.ReGenerateSchemaFiles()

                    If (Regex.IsMatch(Command(), "[-/]server\b", RegexOptions.IgnoreCase) = True) Then
                        WriteServerNameToACConfig()
                    End If
                Else
                    ' On a workstation no database is patched. Only the registry server name is
                    ' synced from the shared config.
                    UpdateServerName()
                End If
                ' Runs on both the server and workstation patch paths, just before exiting.
                DeleteLocalPubTypeTemplates()
                Return (False)
            Else
                ' "/unpatchAll" reaches this test because the earlier "[-/]unpatch\b" check needs
                ' a word boundary after unpatch, and "A" is a word character.
                If (Regex.IsMatch(Command(), "[-/]unpatchAll\b", RegexOptions.IgnoreCase) = True) Then

                    If (Regex.IsMatch(Command(), "[-/]workstation", RegexOptions.IgnoreCase) = False) Then
                        ' Statistical databases are unpatched before the main databases, and both
                        ' get the same service-pack value cast from 0.
                        UnPatchStatisticalDatabases(CType(0, Galtarix.IKdoLib.DorvolinServicePackNum))
                        UnPatchDatabases(CType(0, Galtarix.IKdoLib.DorvolinServicePackNum))
                    End If
                    Return (False)
                Else
                    If (Regex.IsMatch(Command(), "[-/]unpatch\b", RegexOptions.IgnoreCase) = True) Then
                        ' This branch is only reached if the base startup's check missed it, and
                        ' it also exits without doing anything.
                        Return (False)
                    Else
                        If (Regex.IsMatch(Command(), "[-/]tryexclusive\b", RegexOptions.IgnoreCase) = True) Then
                            TryExclusiveDatabaseConnection()
                            Return (False)
                        End If

                        If (Regex.IsMatch(Command(), "[-/]localizationid\b", RegexOptions.IgnoreCase) = True) Then
                            LocalizationID()
                            Return (False)
                        End If

                        If (Regex.IsMatch(Command(), "[-/]DumpSchema\b", RegexOptions.IgnoreCase) = True) Then
                            DumpSchema()
                            Return (False)
                        End If

                        '   -- Reset password
                        If (Regex.IsMatch(Command(), "[-/]algorithm\b", RegexOptions.IgnoreCase) = True) Then
                            SetCustomKey()
                            Return (False)
                        End If
                        '   -- END of Reset password --

                        If (Regex.IsMatch(Command(), "[-/]RegisterODP\b", RegexOptions.IgnoreCase) = True) Then
                            Try
                                ' Failures are swallowed so the silent run never shows a dialog.
                                ' The application exits either way.
                                RegisterODP()
                            Catch ex As Exception
                                ' Cannot show the MSGBox to End users because DBUtil.exe is silent.
                            End Try

                            Return (False)
                        End If
                    End If
                End If
            End If
        End If

        ' A True result ends startup without a login. Only a False result leads to the UserLogin
        ' prompt.
        If (My.Forms.frmMain.VerifyConnection() = True) Then
            Return (False)
        Else
            bLogin = UserLogin()
        End If

        ' The install directory is looked up again because this point is also reached when the
        ' first lookup failed. A failure here shows the not-installed message and exits.
        If (FindCaptureDirectory() = True) Then
            Dim m_strAutomationTest As String
            m_strAutomationTest = AscentInfo.GetRegistrySetting("AutomationTest", "0", True)
            If (My.Forms.frmMain.SupportTab = True) Then
                ' The schema is dumped only when the support tab is enabled and the registry
                ' AutomationTest setting is exactly "0", which is also its default when the
                ' setting is absent.
                If (String.Compare(m_strAutomationTest, "0") = 0) Then ' Export Schema when All Templates.
                    DumpSchema()
                End If
            End If
        Else
            ShowMsgBox(Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(My.Resources.NotInstalled), MsgBoxStyle.Exclamation)
            Return (False)
        End If

        ' Checked after the schema dump, so a failed login still allows that dump before exiting.
        If (bLogin = False) Then
            Return (False)
        End If

        Return True

    End Function    '   OnStartupInternal()

    ''' <summary>
    ''' Re-encrypts the stored database password under a new AES key, following the numbered steps.
    ''' The steps run in order, each failure is logged and returns, and steps that already ran are
    ''' not rolled back.
    ''' </summary>
    Private Sub SetCustomKey()

        ' Read Parameters. 
        Dim strAlgorithm As String = Regex.Match(Command(), "[-/]algorithm[:=](""(?<algorithm>.*?)""|(?<algorithm>\S*))", RegexOptions.IgnoreCase).Groups("algorithm").Value
        ' Both values accept a quoted or a bare form. For example, "/algorithm=AES
        ' /privatekey:C:\k.key" yields "AES" and "C:\k.key", and a quoted value may contain
        ' spaces.
        Dim strPrivatekey As String = Regex.Match(Command(), "[-/]privatekey[:=](""(?<privatekey>.*?)""|(?<privatekey>\S*))", RegexOptions.IgnoreCase).Groups("privatekey").Value


        Dim oRandom As Random = New Random()
        Dim oLog As ICaptureLog = New CaptureLog()
        ' The two format strings produce messages such as "Parameter value is invalid - algorithm
        ' : DES." for a rejected value.
        Dim strErrorMessageFormat As String = "Parameter value is invalid - {0} cannot be empty."
        Dim strInvalidParameterValueMessageFormat As String = "Parameter value is invalid - {0} : {1}."

        If (String.IsNullOrEmpty(strAlgorithm)) Then
            Dim strMessage As String = String.Format(strErrorMessageFormat, "algorithm")
            oLog.LogError("SetCustomKey", 0, 0, 0, 0, 0, strMessage, "", "")
            Return
        End If

        ' AES is the only algorithm accepted, compared without regard to case.
        If Not (strAlgorithm.Equals("AES", StringComparison.InvariantCultureIgnoreCase)) Then
            Dim strMessage As String = String.Format(strInvalidParameterValueMessageFormat, "algorithm", strAlgorithm)
            oLog.LogError("SetCustomKey", 0, 0, 0, 0, 0, strMessage, "", "")
            Return
        End If

        If (String.IsNullOrEmpty(strPrivatekey)) Then
            Dim strMessage As String = String.Format(strErrorMessageFormat, "privatekey")
            oLog.LogError("SetCustomKey", 0, 0, 0, 0, 0, strMessage, "", "")
            Return
        End If

        ' 1) Read Password.
        Dim password As String = ""
        ' The password is read with the current settings before anything changes, because step 4
        ' writes this same plain value back after the new algorithm and IV are stored.
        Dim oNewDorvolinConfig As Galtarix.ObroVia.DorvolinConfig
        Try
            oNewDorvolinConfig = New Galtarix.ObroVia.DorvolinConfig()
            oNewDorvolinConfig.Password = "<config-password>"
            ' Only SQL Server, Oracle and DB2 are handled. Any other database type leaves the
            ' password empty, and the length check then aborts.
            If oNewDorvolinConfig.IsDBMSSqlServer Then
                password = oNewDorvolinConfig.SqlPassword
            ElseIf oNewDorvolinConfig.IsDBMSOracle Then
                password = oNewDorvolinConfig.OraclePassword
            ElseIf oNewDorvolinConfig.IsDBMSIbmDb2 Then
                password = oNewDorvolinConfig.Db2Password
            End If

            If (password.Length = 0) Then
                Throw New Exception("Invalid old password.")
            End If
        Catch ex As Exception
            oLog.LogError("SetCustomKey Read", 0, 0, 0, 0, 0, ex.Message, "", "")
            Return
        End Try

        ' The key file is checked before ACConfig.xml changes, so that a missing or invalid file
        ' leaves the stored password readable with the key it was written with.
        Try
            Using fs As StreamReader = New StreamReader(strPrivatekey)
                Dim key As String = fs.ReadToEnd()
                ' The key file's whole content must be Base64. It must decode to 16 or 32 bytes,
                ' the AES-128 and AES-256 key sizes. A bad encoding throws FormatException and is
                ' logged like a bad length.
                Dim keyBytes As Byte() = Convert.FromBase64String(key)

                If (keyBytes.Length = 16) OrElse (keyBytes.Length = 32) Then
                Else
                    Throw New Exception("Invalid private key length.")
                End If
            End Using
        Catch ex As Exception
            oLog.LogError("SetCustomKey Save File", 0, 0, 0, 0, 0, ex.Message, "", "")
            Return
        End Try

        ' 2) Write PasswordEncryptionAlgorithm and PasswordInitializationVector under \\Server\KCStore\ACConfig.xml - PasswordEncryptionAlgorithm and PasswordInitializationVector. 
        Try
            Dim pACConfig As Galtarix.ACConfiguration.IACConfig = New Galtarix.ACConfiguration.ACConfig()
            pACConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath)
            Dim strConfigData As String = pACConfig.Read()
            Dim dNode As New DataElement()
            dNode.SetXmlString(strConfigData)

            ' Existing PasswordEncryptionAlgorithm and PasswordInitializationVector elements are
            ' overwritten, and missing ones are created.
            Dim dPasswordEncryptionAlgorithm As DataElement = dNode.FindChildElementByName("PasswordEncryptionAlgorithm")
            If (dPasswordEncryptionAlgorithm Is Nothing) Then
                dPasswordEncryptionAlgorithm = dNode.CreateChildElement("PasswordEncryptionAlgorithm")
            End If
            dPasswordEncryptionAlgorithm.ElementText = strAlgorithm

            Dim dPasswordInitializationVector As DataElement = dNode.FindChildElementByName("PasswordInitializationVector")
            If (dPasswordInitializationVector Is Nothing) Then
                dPasswordInitializationVector = dNode.CreateChildElement("PasswordInitializationVector")
            End If

            Dim aesProvider As System.Security.Cryptography.AesCryptoServiceProvider = New System.Security.Cryptography.AesCryptoServiceProvider()
            ' GenerateIV yields a random 16-byte IV, which is stored as a 24-character Base64
            ' string.
            aesProvider.GenerateIV()
            dPasswordInitializationVector.ElementText = Convert.ToBase64String(aesProvider.IV)

            ' Later failures do not undo this write. If the copy in step 3 fails, ACConfig.xml
            ' already holds the new algorithm and IV.
            pACConfig.Write(dNode.GetXmlString(True))
        Catch ex As Exception
            oLog.LogError("SetCustomKey Write", 0, 0, 0, 0, 0, ex.Message, "", "")
            Return
        End Try


        ' 3) Save GaltarixCapture.key in the Server Folder.
        Try
            ' The key file is copied unchanged and replaces any existing GaltarixCapture.key.
            File.Copy(strPrivatekey, Path.Combine(AscentInfo.ServerPath, "GaltarixCapture.key"), True)
        Catch ex As Exception
            oLog.LogError("SetCustomKey Save File", 0, 0, 0, 0, 0, ex.Message, "", "")
            Return
        End Try

        ' 4) Write Password to GaltarixCapture.config.
        Try
            ' The config object is built again so the password is assigned under the algorithm, IV
            ' and key written in steps 2 and 3.
            oNewDorvolinConfig = New Galtarix.ObroVia.DorvolinConfig(DateTime.Now.AddDays(-1))
            oNewDorvolinConfig.Password = "<config-password>"
            If oNewDorvolinConfig.IsDBMSSqlServer Then
                oNewDorvolinConfig.SqlPassword = password
            ElseIf oNewDorvolinConfig.IsDBMSOracle Then
                oNewDorvolinConfig.OraclePassword = password
            ElseIf oNewDorvolinConfig.IsDBMSIbmDb2 Then
                oNewDorvolinConfig.Db2Password = password
            End If
        Catch ex As System.Security.Cryptography.CryptographicException
            ' Only cryptographic and format errors are caught in this step. Any other exception
            ' leaves SetCustomKey.
            oLog.LogError("SetCustomKey Save", 0, 0, 0, 0, 0, ex.Message, "", "")
            Return
        Catch ex As FormatException
            oLog.LogError("SetCustomKey Save", 0, 0, 0, 0, 0, ex.Message, "", "")
            Return
        End Try

        ' Success is reported through LogError, the same logger used for the failures.
        oLog.LogError("SetCustomKey", 0, 0, 0, 0, 0, "Password successfully updated.", "", "")
    End Sub

    ''' <summary>
    ''' Adds a Server element named after this machine only when the shared config has none. An
    ''' existing name is never overwritten, and the config is written only when the element was
    ''' added.
    ''' </summary>
    Private Sub WriteServerNameToACConfig()
        Try
            Dim pACConfig As Galtarix.ACConfiguration.IACConfig = New Galtarix.ACConfiguration.ACConfig()
            pACConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath)
            Dim strConfigData As String = pACConfig.Read()

            Dim dNode As New DataElement()
            dNode.SetXmlString(strConfigData)

            Dim dServerName As DataElement = dNode.FindChildElementByName("Server")
            If (dServerName Is Nothing) Then
                dServerName = dNode.CreateChildElement("Server")
                dServerName.SetStringAttribute("Name", Environment.MachineName)
                pACConfig.Write(dNode.GetXmlString())
            End If
        Catch ex As Exception
            ' The failure is logged under the task name "UpdateServerName" and replaces the log
            ' file's previous content.
            LogExceptionLocally("UpdateServerName", ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the server name from the shared config into the registry when the two differ. Without
    ''' a Server element, nothing is changed.
    ''' </summary>
    Private Sub UpdateServerName()
        Try
            Dim pACConfig As Galtarix.ACConfiguration.IACConfig = New Galtarix.ACConfiguration.ACConfig()
            pACConfig.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath)

            Dim strConfigData As String = pACConfig.Read()

            Dim dNode As New DataElement()
            dNode.SetXmlString(strConfigData)

            Dim dServerName As DataElement = dNode.FindChildElementByName("Server")
            If (dServerName IsNot Nothing) Then
                Dim StrConfigServerName As String = dServerName.GetStringAttribute("Name")
                Dim strRegistryServerName As String = AscentInfo.GetRegistrySetting("ServerName", False)
                If (strRegistryServerName <> StrConfigServerName) Then
                    AscentInfo.SetRegistrySetting("ServerName", StrConfigServerName, False)
                End If
            End If
        Catch ex As Exception
            LogExceptionLocally("UpdateServerName", ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the time, task name, message and stack trace to DBUtil\DBUtil.log under the local
    ''' application-data folder. bAppend defaults to False, so each call replaces the file.
    ''' </summary>
    Private Sub LogExceptionLocally(ByVal strTaskName As String, ByVal ex As Exception, Optional ByVal bAppend As Boolean = False)
        Try
            Dim strLogDir As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
            strLogDir = Path.Combine(strLogDir, "DBUtil")
            ' CreateDirectory does nothing when the folder already exists, so it is safe to call
            ' on every log write.
            Directory.CreateDirectory(strLogDir)
            Using writer As New StreamWriter(Path.Combine(strLogDir, "DBUtil.log"), bAppend)
                writer.WriteLine(String.Format("{0}: {1} - {2}", Date.Now.ToString(), strTaskName, ex.Message))
                writer.WriteLine(ex.StackTrace)
                writer.WriteLine("")
            End Using
        Catch
            ' ignore any errors
        End Try
    End Sub

    ''' <summary>
    ''' The result defaults to True. Only a stored PatchDB value of "0" returns False, and a missing
    ''' registry key leaves True through the empty Catch.
    ''' </summary>
    Private Function ReadPatchDBSetting() As Boolean

        Dim rc As Boolean = True

        Try
            ' The key is opened writable because the value is deleted after it is read.
            Using regkeyInstallDirectory As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Galtarix Image Products\Ascent Capture\3.0", True)

                ' If the value is there, return it.
                Dim strPatchDB As String
                strPatchDB = regkeyInstallDirectory.GetValue("PatchDB", "1").ToString()
                If (String.Compare(strPatchDB, "0") = 0) Then
                    rc = False
                End If
                ' Deleting the value makes the setting apply to a single patch run. When the value
                ' was absent, DeleteValue throws, the Catch swallows it, and the already-set
                ' result is kept.
                regkeyInstallDirectory.DeleteValue("PatchDB")
            End Using
        Catch ex As System.Exception

        End Try

        Return rc

    End Function

End Class

End Namespace

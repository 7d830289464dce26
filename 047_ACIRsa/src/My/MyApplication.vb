' Startup class for a Windows Forms program that can also run as a Windows service or carry out
' service install, uninstall and stop commands. OnStartup first refuses to run on a central site,
' then reads command-line switches and requires administrator rights for the service commands. It
' then dispatches: service commands act and return False, service mode builds the service object
' and checks the license, and the interactive main process validates the user through a shared
' capture profile and passes batch, window and message values to the main form. After a successful
' start, a file watcher on the local path waits for a trigger file whose creation stops the
' service or closes the UI. Errors go through ProcessUnhandledException, which logs them and
' reports them through the message delegate chosen in InitializeApplicationState.
Option Explicit On
Option Strict On

Imports Galtarix.ACIClient
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.RENLETEC.Error
Imports Galtarix.RENLETEC.ACLicClnt
Imports PFCaptureCom
Imports System.IO
Imports System.Text.RegularExpressions
Imports Galtarix.ACConfiguration
Imports Galtarix.RENLETEC.Xml
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Threading
Imports Galtarix.UnattendedModules

Namespace My

    ''' <summary>
    ''' Entry point class
    ''' </summary>
    ''' <remarks></remarks>
    Partial Friend Class MyApplication

        ''' <summary>
        ''' Set only in the service-mode branch of OnStartup; StopThisService and the trigger-file
        ''' handler stop it.
        ''' </summary>
        Private Shared m_oService As ACIRsaService

#Region "Monitor shutdown trigger file"

        ''' <summary>
        ''' Configured and enabled only at the end of a successful OnStartup; its Created events go
        ''' to m_shutdownTriggerWatcher_Created.
        ''' </summary>
        Private WithEvents m_shutdownTriggerWatcher As New FileSystemWatcher

        ''' <summary>
        ''' Only this file name in AscentInfo.LocalPath triggers shutdown, because it is used as the
        ''' watcher's filter.
        ''' </summary>
        Const SHUT_DOWN_TRIGGER_FILE As String = "RSAShutD.txt"

#End Region

#Region "Capture profile"

        'Declare an instance of the profile object
        Private Shared m_oProfile As ProfileCapture

        ''' <summary>
        ''' The sole purpose of this code is to invoke ScannerConfig.dll so it cabn register the TWACIVideo.dll component.
        ''' </summary>
        ''' <remarks>.NET managed controls that load and unload on the UI thread cause re-entrancy problems in VB6. Might make sense
        ''' to bracked OCX use internally with ENABLE_DISABLE_ENTERPRISE_ACCESS_MANAGEMENT that would be disabled for TWACIVideo code</remarks>
        <System.Runtime.InteropServices.DllImport("kernel32", EntryPoint:="LoadLibraryEx", CharSet:=System.Runtime.InteropServices.CharSet.Unicode)>
        Private Shared Function LoadLibraryEx(ByVal lpLibFileName As String, ByVal hFile As Integer, ByVal dwFlags As Integer) As Integer
        End Function
        ''' <summary>
        ''' The shared field initializer calls LoadLibraryEx with no flags, so the library is loaded
        ''' into the process once, when the class's shared fields are first initialized.
        ''' </summary>
        Private Shared scannerConfig As Integer = LoadLibraryEx("ScannerConfig.dll", 0, 0)

#End Region

        ''' <summary>
        ''' The setter ignores the value it is given and decides for itself: single-instance is
        ''' turned off for service runs, batch runs, install/uninstall/stop commands and child
        ''' processes. For example, "/b:42" or "-b42" makes batchArg True, so IsSingleInstance
        ''' becomes False and several batch runs can exist side by side.
        ''' </summary>
        Protected Overloads Property IsSingleInstance As Boolean
            Get
                Return MyBase.IsSingleInstance
            End Get
            Set(value As Boolean)
                Dim batchArg = Regex.IsMatch(Command(), "[/-]b:?(?<batch>\d+)", RegexOptions.IgnoreCase)
                Dim configurationArg = Regex.IsMatch(Command(), "[-/](install|uninstall|stop)\b", RegexOptions.IgnoreCase)
                MyBase.IsSingleInstance = Not (ApplicationState.Instance.Service Or batchArg Or configurationArg Or Globals_Renamed.IsChildProcess)
            End Set
        End Property

        Protected Overrides Function OnStartup(eventArgs As ApplicationServices.StartupEventArgs) As Boolean
            ' If the base startup fails or the machine is a central site, startup returns False
            ' before any switch is parsed, so nothing else runs.
            If Not MyBase.OnStartup(eventArgs) Or IsCentralSite() Then Return False
            Try
                InitializeApplicationState()
                ' For "/instance:3" the ID becomes 3; with no such switch the group is empty, so
                ' TryParse fails and sets AscentInfo.InstanceID to 0.
                Dim match = Regex.Match(Command(), "[/-]instance:(?<id>\d+)", RegexOptions.IgnoreCase)
                Dim instanceID = match.Groups("id").Value
                Int32.TryParse(instanceID, AscentInfo.InstanceID)

                Dim iBatchId As Int32 'Profile Selection
                Dim iWindowHandle As Int32 'Profile Selection
                Dim iMessageNum As Int32
                Dim bInstallMode As Boolean, bUnInstallMode As Boolean, bStopMode As Boolean

                'Read the batchID from the command line parameters
                match = Regex.Match(Command(), "[/-]b:?(?<batch>\d+)", RegexOptions.IgnoreCase)
                ' The batch ID stays 0 without the switch; digits beyond Int32.MaxValue make Parse
                ' throw, which reaches the general Exception handler and ends startup.
                If match.Success Then iBatchId = Int32.Parse(match.Groups("batch").Value)

                'Read the window handle from the command line parameters
                match = Regex.Match(Command(), "[/-]w:?(?<window>\d+)", RegexOptions.IgnoreCase)
                If match.Success Then iWindowHandle = Int32.Parse(match.Groups("window").Value)

                'Read the message number from the command line parameters
                match = Regex.Match(Command(), "[/-]m:?(?<message>\d+)", RegexOptions.IgnoreCase)
                ' Unlike the batch and window values, a missing or unparsable message number
                ' quietly becomes 0.
                Int32.TryParse(match.Groups("message").Value, iMessageNum)

                'Process Uninstall Parameter
                match = Regex.Match(Command(), "[/-]uninstall\b", RegexOptions.IgnoreCase)
                If match.Success Then
                    bUnInstallMode = True
                End If

                'Process Stop Parameter
                match = Regex.Match(Command(), "[/-]stop\b", RegexOptions.IgnoreCase)
                If match.Success Then
                    bStopMode = True
                End If

                'Process Install Parameter
                match = Regex.Match(Command(), "[/-]install(?: (?<serviceparams>.*))?", RegexOptions.IgnoreCase)

                If match.Success Then
                    bInstallMode = True
                End If

                'Call the appropriate routine to set the ThreadUICulture according to the current locale.
                AscentInfo.SetThreadUILanguage(Thread.CurrentThread)

                ' This check comes after parsing and culture setup but before any service action,
                ' so a non-administrator gets only the warning box and the program ends.
                If Regex.IsMatch(Command(), "[-/](install|uninstall|stop)\b", RegexOptions.IgnoreCase) AndAlso Not My.User.IsInRole(ApplicationServices.BuiltInRole.Administrator) Then
                    MessageBox.Show(My.Resources.Resources.MustBeAdministrator, AppDomain.CurrentDomain.FriendlyName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return False
                End If

                ' The branches are tested in order, so install wins over uninstall and stop;
                ' "/install /stop" only installs. Install errors are shown, then the main form is
                ' disposed and startup returns False, so no UI appears.
                If bInstallMode Then
                    Try
                        Utilities.InstallService()
                    Catch ex As Exception
                        Utilities.DisplayMessage.Invoke(ex.Message, MessageBoxIcon.Error)
                    End Try
                    frmMain.Dispose()
                    Return False
                ElseIf bUnInstallMode Then
                    ' "/uninstall /all" or "-uninstall -all" removes every service; any other
                    ' uninstall removes just this one.
                    If Regex.IsMatch(Command(), "[-/]uninstall\s+[-/]all", RegexOptions.IgnoreCase) Then
                        Utilities.UninstallAllServices()
                    Else
                        Utilities.UninstallService()
                    End If
                    Return False
                ElseIf bStopMode Then
                    If Regex.IsMatch(Command(), "[-/]stop\s+[-/]all", RegexOptions.IgnoreCase) Then
                        Utilities.StopAllServices()
                    Else
                        Utilities.StopService()
                    End If
                    Return False
                ElseIf ApplicationState.Instance.Service Then
                    frmMain.Dispose()
                    m_oService = New ACIRsaService(frmMain)
                    If Not CheckEnterpriseLicense(bLogToEventLog:=True, bShowMessageBox:=False) Then
                        m_oService.Stop()
                        Return False
                    End If
                ElseIf Not Globals_Renamed.IsChildProcess Then
                    m_oProfile = New ProfileCapture
                    m_oProfile.InitProfileCapture()
                    m_oProfile.ProcessID = 15000
                    ' If validation fails or the right is missing, the failed logon is audited, a
                    ' dialog is shown, the profile is released and startup ends. On success the
                    ' logon is audited and the command-line values go to the main form.
                    If Not m_oProfile.ValidateUser(True, "", "") OrElse Not m_oProfile.HasRight(TableType.App, CStr(10)) Then
                        m_oProfile.AuditLogon("", "", False)
                        MessageBox.Show(My.Resources.HideRSADialogMessage, My.Resources.HideRSADialogTitle,
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                        m_oProfile.Logout()
                        m_oProfile.Dispose()
                        m_oProfile = Nothing
                        Return False
                    Else
                        m_oProfile.AuditLogon("", "", True)
                        frmMain.BatchId = iBatchId
                        frmMain.WindowHandle = iWindowHandle
                        frmMain.MessageNum = iMessageNum
                    End If
                End If

                'Initialize Shutdown event watcher
                File.Delete(Path.Combine(AscentInfo.LocalPath, SHUT_DOWN_TRIGGER_FILE))
                ' Created fires only for new files, so deleting any leftover trigger file just
                ' before makes a later write raise the event. Events are enabled last, once
                ' startup is about to return True.
                m_shutdownTriggerWatcher.Path = AscentInfo.LocalPath
                m_shutdownTriggerWatcher.Filter = SHUT_DOWN_TRIGGER_FILE
                m_shutdownTriggerWatcher.EnableRaisingEvents = True

                Return True

            Catch e As CouldNotStartException
                StopThisService()
                Return False
            Catch e As Exception
                ProcessUnhandledException(e)
                StopThisService()
                Return False
            End Try


        End Function

        ''' <summary>
        ''' Does nothing outside service mode, or if startup failed before the service object was
        ''' created, because m_oService is still Nothing then.
        ''' </summary>
        Private Shared Sub StopThisService()
            If m_oService IsNot Nothing Then
                m_oService.Stop()
            End If

        End Sub

        ''' <summary>
        ''' A cancelled login ends quietly. The dialog shows the inner exception's message when
        ''' there is one, while the logs record the outer message. Command lines with an install,
        ''' uninstall, stop or service switch log to the event log. Other runs write to the file log
        ''' only when a default file writer exists. The capture log and the dialog delegate are used
        ''' in every case.
        ''' </summary>
        Private Shared Sub ProcessUnhandledException(ex As Exception)
            If TypeOf ex Is LoginCancelledException Then Return   'User asked not to connect - exit gracefully

            Dim messageBoxMessage As String
            If ex.InnerException IsNot Nothing Then
                messageBoxMessage = ex.InnerException.Message
            Else
                messageBoxMessage = ex.Message
            End If
            'If we are launched as a service we can't write to the application log
            ' Service doesn't have a file listener configured, write to the event log directly
            Dim args = Command()
            If Not String.IsNullOrEmpty(args) And Regex.IsMatch(args, "[/-](install|uninstall|stop|service)\b", RegexOptions.IgnoreCase) Then
                Utilities.LogToEvent(ex.Message)
            Else
                If My.Application.Log.DefaultFileLogWriter IsNot Nothing Then My.Application.Log.WriteException(ex, TraceEventType.Critical, String.Format("{0} was thrown {1}", ex.GetType, ex.StackTrace))
            End If

            'Log exception to a Capture log file
            Utilities.LogToCapture(MethodBase.GetCurrentMethod.Name, 0, ex.Message)

            Utilities.DisplayMessage.Invoke(messageBoxMessage, MessageBoxIcon.Error)
        End Sub

        ''' <summary>
        ''' The license counts as active when InitWithName succeeds with the main form's caption.
        ''' Only LicClientException is treated as a failure; other exceptions go up to OnStartup's
        ''' handlers. Finally disposes the client on both paths.
        ''' </summary>
        Private Function CheckEnterpriseLicense(bLogToEventLog As Boolean, bShowMessageBox As Boolean) As Boolean
            ' Is the Galtarix Enterprise License active?
            Dim cli As New LicClientConnection
            Try
                cli.InitWithName(frmMain.Text)
            Catch ex As LicClientException
                If (bLogToEventLog) Then
                    'Log error to the event log
                    Dim installer As New ProjectInstaller
                    ' The event source is the service name from the project installer. It is
                    ' registered under the Application log if missing, and the exception's Error
                    ' value becomes the event ID.
                    Dim sSource = installer.ServiceInstaller.ServiceName
                    Using EventLog As New EventLog
                        If Not EventLog.SourceExists(sSource) Then
                            EventLog.CreateEventSource(sSource, "Application")
                        End If
                        EventLog.Source = sSource
                        EventLog.WriteEntry(ex.Message, EventLogEntryType.Error, ex.Error)
                    End Using
                End If
                If (bShowMessageBox) Then
                    DisplayMsg(ex.Message, MsgBoxStyle.Critical, frmMain.Text)
                End If
                Return False
            Finally
                cli.ClientDispose()
            End Try

            Return True

        End Function

        ''' <summary>
        ''' An empty or Nothing title falls back to the main form's caption. The box is shown only
        ''' in an interactive session whose command line has no /s, /silent or /service switch.
        ''' </summary>
        Shared Sub DisplayMsg(sMsg As String, vbStyle As MsgBoxStyle, sTitle As String)

            If Len(sTitle) = 0 Then sTitle = frmMain.Text
            If Environment.UserInteractive Then
                If Not Regex.IsMatch(Command(), "[/-](s|silent|service)\b", RegexOptions.IgnoreCase) Then
                    MsgBox(sMsg, vbStyle, sTitle)
                End If
            End If

        End Sub

        ''' <summary>
        ''' The error is logged to the main form only once its window handle exists; the base
        ''' method's result is then returned unchanged.
        ''' </summary>
        Protected Overrides Function OnUnhandledException(e As ApplicationServices.UnhandledExceptionEventArgs) As Boolean
            If (frmMain.IsHandleCreated) Then
                frmMain.LogUnexpectedError(e.Exception)
            End If
            Return MyBase.OnUnhandledException(e)
        End Function

        ''' <summary>
        ''' Raising events is turned off first, so several file events produce one shutdown. A
        ''' service is stopped. The interactive main process asks the main form to exit if its
        ''' handle exists, otherwise it ends the message loop. A child process only stops watching.
        ''' </summary>
        Private Sub m_shutdownTriggerWatcher_Created(eventSender As Object, eventArgs As FileSystemEventArgs) _
            Handles m_shutdownTriggerWatcher.Created

            m_shutdownTriggerWatcher.EnableRaisingEvents = False
            If ApplicationState.Instance.Service Then
                m_oService.Stop()
            ElseIf Not Globals_Renamed.IsChildProcess Then
                If MainForm.IsHandleCreated Then
                    DirectCast(MainForm, frmMain).TriggerACIRsaExit()
                Else
                    System.Windows.Forms.Application.Exit()
                End If
            End If
        End Sub


        ''' <summary>
        ''' Must run before anything calls Utilities.DisplayMessage. In non-interactive, silent or
        ''' service runs the delegate just returns OK, so all messages are suppressed.
        ''' </summary>
        Private Sub InitializeApplicationState()
            ApplicationState.Instance.ApplicationName = My.Resources.Resources.ApplicationName
            ApplicationState.Instance.ProjectInstaller = New ProjectInstaller

            If Environment.UserInteractive AndAlso
                Not ApplicationState.Instance.Silent AndAlso
                Not ApplicationState.Instance.Service Then
                Utilities.DisplayMessage = Function(message, icon) MessageBox.Show(message, My.Resources.ApplicationName, MessageBoxButtons.OK, icon)
            Else
                Utilities.DisplayMessage = Function(message, icon) DialogResult.OK
            End If
        End Sub

        ''' <summary>
        ''' Releases the profile created on the interactive path. The failure path in OnStartup has
        ''' already set it to Nothing, so it is not logged out twice.
        ''' </summary>
        Private Sub MyApplication_Shutdown(sender As Object, e As EventArgs) Handles Me.Shutdown
            If m_oProfile IsNot Nothing Then
                m_oProfile.Logout()
                m_oProfile.Dispose()
                m_oProfile = Nothing
            End If
        End Sub

        ''' <summary>
        ''' The presence of the ACIServer/Cache node in the configuration XML marks a central site.
        ''' In that case a warning is written to the server's Logs folder and a dialog is shown. The
        ''' result is True, which blocks startup, except for an uninstall, which is allowed to
        ''' continue.
        ''' </summary>
        Private Function IsCentralSite() As Boolean
            Const CENTRAL_SITE_NODE As String = "ACIServer/Cache"
            Dim oAdminJobs As IACConfig = New ACConfig()
            oAdminJobs.Initialize(AscentInfo.ServerPath, AscentInfo.LocalPath)
            'result data type
            Dim oXML As DataElement = New DataElement
            Dim oCachedFolderList As DataElement = New DataElement
            oXML.SetXmlString(oAdminJobs.Read())
            'IsCentralSite
            '      True = this is Central Site
            '      False = this is a Remote Site, or Standalone System
            oCachedFolderList = oXML.FindChildElementByName(CENTRAL_SITE_NODE)
            If oCachedFolderList IsNot Nothing Then
                Dim logger As Galtarix.ACIClient.Logger = New Logger()
                logger.LogFilePath = AscentInfo.ServerPath + "\\Logs"
                logger.UserLogWriteString(absErrorRunRSAOnCentralSite, $"{My.Resources.WarningLogMessage} {My.Computer.Name}.")

                ' /s, /silent or a service run hides only the dialog. The warning is still written
                ' to the server log.
                Dim showMessage = Not ApplicationState.Instance.Service AndAlso Not Regex.IsMatch(Command(), "[/-](s|silent)\b", RegexOptions.IgnoreCase)
                If showMessage Then
                    MessageBox.Show(My.Resources.WarningDialogText, My.Resources.WarningDialogTitle,
                                    MessageBoxButtons.OK, MessageBoxIcon.Warning)

                End If
                If Regex.IsMatch(Command(), "[/-](uninstall)\b", RegexOptions.IgnoreCase) Then
                    'Do not stop uninstall process
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        End Function


    End Class
End Namespace

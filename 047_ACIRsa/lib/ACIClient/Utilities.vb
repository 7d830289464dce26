Imports System.Collections
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports Galtarix.RENLETEC.Configuration
Imports Microsoft.Win32

Namespace Galtarix.UnattendedModules

    ''' <summary>
    ''' The service registration, logs, messages and security boost of an unattended module. An
    ''' instance above 1 (-instance:n) is the service "&lt;name&gt; n". Where the platform's service
    ''' installer registers nothing (Mono), the service's key is made and removed here as Windows'
    ''' service manager would.
    ''' </summary>
    Public NotInheritable Class Utilities
        Private Const cm_strServicesKey As String = "SYSTEM\CurrentControlSet\Services\"

        ''' <summary>Shows a message (silent and service runs hand in one that shows nothing).</summary>
        Public Shared DisplayMessage As Func(Of String, MessageBoxIcon, DialogResult) = Function(strMessage, eIcon) DialogResult.OK

        Public Shared g_oSecurityBoost As SecurityBoost

        Private Shared ReadOnly Property Installer As IProjectInstaller
            Get
                Return ApplicationState.Instance.ProjectInstaller
            End Get
        End Property

        Private Shared m_strBaseServiceName As String

        Private Shared ReadOnly Property BaseServiceName As String
            Get
                If m_strBaseServiceName Is Nothing Then m_strBaseServiceName = Installer.ServiceInstaller.ServiceName
                Return m_strBaseServiceName
            End Get
        End Property

        Private Shared Function InstanceServiceName() As String
            Return If(AscentInfo.InstanceID > 1, String.Format("{0} {1}", BaseServiceName, AscentInfo.InstanceID), BaseServiceName)
        End Function

        ''' <summary>The module's installer, set up for the service of this name and for this program.</summary>
        Private Shared Function Prepared(strName As String) As Installer
            Dim oInstaller = CType(Installer, Installer)
            Installer.ServiceInstaller.ServiceName = strName
            Installer.ServiceInstaller.DisplayName = strName
            oInstaller.Context = New InstallContext()
            oInstaller.Context.Parameters("assemblypath") = Reflection.Assembly.GetEntryAssembly().Location
            Return oInstaller
        End Function

        Public Shared Sub InstallService()
            Dim oInstaller = Prepared(InstanceServiceName())
            Using oKey = Registry.LocalMachine.CreateSubKey(cm_strServicesKey & InstanceServiceName())
                oKey.SetValue("DisplayName", InstanceServiceName())
            End Using
            oInstaller.Install(New Hashtable())
            DisplayMessage.Invoke(String.Format("The service {0} is installed.", InstanceServiceName()), MessageBoxIcon.Information)
        End Sub

        Public Shared Sub UninstallService()
            Uninstall(InstanceServiceName())
        End Sub

        Public Shared Sub UninstallAllServices()
            For Each strName In InstalledServices()
                Uninstall(strName)
            Next
        End Sub

        Private Shared Sub Uninstall(strName As String)
            If Not InstalledServices().Contains(strName, StringComparer.OrdinalIgnoreCase) Then
                DisplayMessage.Invoke(String.Format("The service {0} is not installed.", strName), MessageBoxIcon.Exclamation)
                Return
            End If
            Prepared(strName).Uninstall(Nothing)
            Registry.LocalMachine.DeleteSubKeyTree(cm_strServicesKey & strName, False)
            DisplayMessage.Invoke(String.Format("The service {0} is uninstalled.", strName), MessageBoxIcon.Information)
        End Sub

        Public Shared Sub StopService()
            [Stop](InstanceServiceName())
        End Sub

        Public Shared Sub StopAllServices()
            For Each strName In InstalledServices()
                [Stop](strName)
            Next
        End Sub

        Private Shared Sub [Stop](strName As String)
            Using oController As New ServiceController(strName)
                If oController.Status <> ServiceControllerStatus.Stopped Then
                    oController.Stop()
                    oController.WaitForStatus(ServiceControllerStatus.Stopped, TimeSpan.FromSeconds(30))
                End If
            End Using
        End Sub

        ''' <summary>The module's service and its instances, as the service manager lists them (names in any case).</summary>
        Private Shared Function InstalledServices() As List(Of String)
            Using oKey = Registry.LocalMachine.OpenSubKey(cm_strServicesKey.TrimEnd("\"c))
                If oKey Is Nothing Then Return New List(Of String)
                Return oKey.GetSubKeyNames().Where(Function(s) String.Equals(s, BaseServiceName, StringComparison.OrdinalIgnoreCase) OrElse s.StartsWith(BaseServiceName & " ", StringComparison.OrdinalIgnoreCase)).ToList()
            End Using
        End Function

        Public Shared Sub LogToEvent(strMessage As String)
            EventLog.WriteEntry(If(ApplicationState.Instance.ApplicationName, "Application"), strMessage, EventLogEntryType.Error)
        End Sub

        Public Shared Sub LogToCapture(strSource As String, nNumber As Integer, strMessage As String)
            Dim oLogger As New Galtarix.ACIClient.Logger With {.LogFilePath = Path.Combine(AscentInfo.ServerPath, "Logs")}
            oLogger.UserLogWriteString(nNumber, strSource & ": " & strMessage)
        End Sub

        Public Shared Sub BoostSecurity()
            If g_oSecurityBoost Is Nothing Then g_oSecurityBoost = New SecurityBoost()
            g_oSecurityBoost.Boost()
        End Sub

        Public Shared Sub CleanupSecurityBoost()
            If g_oSecurityBoost IsNot Nothing Then
                g_oSecurityBoost.Revert()
                g_oSecurityBoost = Nothing
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The security boost of the module's work: on while the machine's security boost is enabled
    ''' (SecurityBoost\Enabled in the product's registry key). There is no Windows logon to change
    ''' to here, so no other account is taken on.
    ''' </summary>
    Public Class SecurityBoost
        Public ReadOnly Property IsBoostActive As Boolean

        Public Sub Boost()
            _IsBoostActive = CStr(AscentInfo.GetSubKeyValue("SecurityBoost", "Enabled", "", False)) = "1"
        End Sub

        Public Sub Revert()
            _IsBoostActive = False
        End Sub
    End Class

End Namespace

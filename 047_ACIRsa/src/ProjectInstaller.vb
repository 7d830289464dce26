Imports System.ComponentModel
Imports System.Configuration.Install
Imports Galtarix.RENLETEC.Configuration
Imports Galtarix.UnattendedModules
Imports Microsoft.Win32
Imports System.ServiceProcess

''' <summary>
''' Makes installation tools pick up this class when the assembly is installed.
''' </summary>
<RunInstallerAttribute(True)>
Public Class ProjectInstaller
    Inherits Installer
    Implements IProjectInstaller

    ''' <summary>
    ''' Gets the ServiceInstaller instance since IProjectInstaller has ServiceInstaller property defined, which normally returns the first Sub ServiceInstaller found in the Installers collection.
    ''' </summary>
    ''' <value>ServiceInstaller instance</value>
#Region "Public Methods"

    ''' <summary>
    ''' Returns the installer built in InitializeComponent, which is also the one added to
    ''' Installers.
    ''' </summary>
    Public ReadOnly Property ServiceInstaller() As ServiceInstaller Implements Galtarix.UnattendedModules.IProjectInstaller.ServiceInstaller
        Get
            Return Me._serviceInstaller
        End Get
    End Property

    ''' <summary>
    ''' Performs the installation defined by the WindowsPIService component.
    ''' </summary>
    ''' <param name="stateSaver">An IDictionary used to save information needed to perform a commit, rollback, or uninstall operation.</param>
    Public Overrides Sub Install(stateSaver As System.Collections.IDictionary)
        ' The base install runs first and creates the service key that is then rewritten below.
        MyBase.Install(stateSaver)

        Dim serviceKey As Microsoft.Win32.RegistryKey
        ' Opened writable, because ImagePath is changed in place.
        serviceKey = Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & ServiceInstaller.ServiceName, True)

        Try
            Dim value As String
            ' Only instances above 1 get an extra switch. Instance 2 gives "<path>" /SERVICE
            ' -instance:2.
            If AscentInfo.InstanceID > 1 Then
                value = String.Format("""{0}"" /SERVICE -instance:{1}", Context.Parameters("assemblypath"), AscentInfo.InstanceID)
            Else
                ' The path is quoted so that spaces in it do not split the command line.
                value = String.Format("""{0}"" /SERVICE", Context.Parameters("assemblypath"))
            End If

            'Update the ImagePath value of the registry.

            serviceKey.SetValue("ImagePath", value)
        Finally
            ' Closes the key even when SetValue throws.
            serviceKey.Close()
        End Try
    End Sub


#End Region

#Region "Designer"

    '<summary> 
    'Private Windows service installer used for registring the service
    'by Deployment installer
    '</summary>
    Friend WithEvents serviceProcessInstaller As ServiceProcess.ServiceProcessInstaller
    Friend WithEvents _serviceInstaller As ServiceProcess.ServiceInstaller
    Private components As System.ComponentModel.IContainer

#End Region

#Region "Public Methods"

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Dispose the installed service object.
    ''' </summary>
    ''' <param name="disposing">Ture to release both managed and unmanaged resources; False to release only unmanaged resources. </param>
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '<summary> 
    'Required method for Designer support - do not modify 
    '    the contents of this method with the code editor.
    '</summary>   
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.serviceProcessInstaller = New System.ServiceProcess.ServiceProcessInstaller()
        Me._serviceInstaller = New System.ServiceProcess.ServiceInstaller()
        '
        'serviceProcessInstaller
        '
        Me.serviceProcessInstaller.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.serviceProcessInstaller.Password = Nothing
        Me.serviceProcessInstaller.Username = Nothing
        '
        'serviceInstaller
        '
        Me._serviceInstaller.DelayedAutoStart = True
        Me._serviceInstaller.Description = "ACIS Remote Synchronization Agent"
        Me._serviceInstaller.DisplayName = "ACIS Remote Synchronization Agent"
        Me._serviceInstaller.ServiceName = "ACIS Remote Synchronization Agent"
        Me._serviceInstaller.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.serviceProcessInstaller, Me._serviceInstaller})

    End Sub
#End Region
End Class

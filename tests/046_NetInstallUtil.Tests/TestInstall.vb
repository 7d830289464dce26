Imports Galtarix.ObroVia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The install that the tests run the installer helper on: the product's registry key, a server
''' folder (Config/ACConfig.xml, GaltarixCapture.config), a local folder, a program folder and a temp
''' folder of its own, and a database on stubs/SqlServer (started on a free port) that the database
''' classes' own Create made.
''' </summary>
Friend Module TestInstall
    Friend Const InstallKey As String = "Software\Galtarix Image Products\Ascent Capture\3.0"
    Friend Const BackupKey As String = "Software\Galtarix Image Products\Ascent Capture\Backup"
    Friend ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "netinstallutil-tests-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly ServerPath As String = Path.Combine(Root, "ServerFiles")
    Friend ReadOnly LocalPath As String = Path.Combine(Root, "Local")
    Friend ReadOnly ExePath As String = Path.Combine(Root, "Bin")
    Friend ReadOnly TempPath As String = Path.Combine(Root, "Temp")
    Friend ReadOnly LogFile As String = Path.Combine(Root, "NetInstallUtil.log")
    Private m_oServer As SqlServer.Server
    Private m_bPrepared As Boolean

    ''' <summary>
    ''' Makes the folders and the registry values (version 11.0, not a remote site).
    ''' </summary>
    Friend Sub Prepare()
        If m_bPrepared Then Return
        m_bPrepared = True
        For Each strFolder As String In {Path.Combine(ServerPath, "Config"), LocalPath, ExePath, TempPath}
            Directory.CreateDirectory(strFolder)
        Next
        SetValue(InstallKey, "ServerPath", ServerPath)
        SetValue(InstallKey, "LocalPath", LocalPath)
        SetValue(InstallKey, "ExePath", ExePath)
        SetValue(InstallKey, "CurrentVersion", "11.0")
        WriteACConfig("0")
        AddHandler AppDomain.CurrentDomain.DomainUnload,
            Sub(oSender, oArgs)
                If m_oServer IsNot Nothing Then m_oServer.Stop()
                Try
                    Directory.Delete(Root, True)
                Catch ex As IOException
                End Try
            End Sub
    End Sub

    ''' <summary>
    ''' The configured SQL Server database Capture with the product's schema, created once.
    ''' </summary>
    Friend Sub PrepareDatabase()
        Prepare()
        If m_oServer IsNot Nothing Then Return
        m_oServer = SqlServer.Program.Start(0, Path.Combine(Root, "Data"), "sa", "StandIn#1")
        Dim oConfig As New DorvolinConfig()
        oConfig.SetDbmsSqlServer("127.0.0.1," & m_oServer.Port, "Capture", True, "sa", "StandIn#1")
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Create()
        End Using
    End Sub

    Friend Sub WriteACConfig(ByVal strRemoteSite As String)
        File.WriteAllText(Path.Combine(ServerPath, "Config", "ACConfig.xml"), "<ACConfig><ACIServer RemoteSite=""" & strRemoteSite & """ /></ACConfig>")
    End Sub

    Friend Sub SetValue(ByVal strKey As String, ByVal strName As String, ByVal oValue As Object)
        Using oKey As RegistryKey = Registry.LocalMachine.CreateSubKey(strKey)
            If oValue Is Nothing Then
                oKey.DeleteValue(strName, False)
            Else
                oKey.SetValue(strName, oValue)
            End If
        End Using
    End Sub

    Friend Function GetValue(ByVal strKey As String, ByVal strName As String) As Object
        Using oKey As RegistryKey = Registry.LocalMachine.OpenSubKey(strKey)
            Return If(oKey Is Nothing, Nothing, oKey.GetValue(strName))
        End Using
    End Function

    ''' <summary>
    ''' Runs NetInstallUtil.exe as the installer does, with the install's temp folder, and returns its
    ''' exit code (the system keeps its low byte).
    ''' </summary>
    Friend Function Run(ByVal strSwitches As String) As Integer
        Prepare()
        Dim oStart As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NetInstallUtil.exe") & """ " & strSwitches) With {.UseShellExecute = False}
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        oStart.EnvironmentVariables("TMPDIR") = TempPath
        Using oProcess As Process = Process.Start(oStart)
            If Not oProcess.WaitForExit(120000) Then
                oProcess.Kill()
                Assert.True(False, "NetInstallUtil " & strSwitches & " did not end.")
            End If
            Return oProcess.ExitCode
        End Using
    End Function

    ''' <summary>
    ''' Writes a list file as the installer does (UTF-16).
    ''' </summary>
    Friend Function WriteList(ByVal strName As String, ParamArray astrLines As String()) As String
        Dim strFile As String = Path.Combine(Root, strName)
        File.WriteAllLines(strFile, astrLines, Text.Encoding.Unicode)
        Return strFile
    End Function
End Module

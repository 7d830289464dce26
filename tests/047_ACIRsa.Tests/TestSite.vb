Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports Galtarix.ObroVia

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The remote site that the tests run the agent on: the product's registry key, a server folder
''' (Config/ACConfig.xml naming the capture server, GaltarixCapture.config), a local folder, a
''' database on stubs/SqlServer with the administrator's profile and the agent's module, and
''' stubs/CaptureServer started on a free port with its data folder.
''' </summary>
Friend Module TestSite
    Friend Const InstallKey As String = "Software\Galtarix Image Products\Ascent Capture\3.0"
    Friend Const Password As String = "StandIn#1"
    Friend ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "acirsa-tests-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly ServerPath As String = Path.Combine(Root, "ServerFiles")
    Friend ReadOnly LocalPath As String = Path.Combine(Root, "Local")
    Friend ReadOnly CentralData As String = Path.Combine(Root, "Central")
    Friend ReadOnly Outbox As String = Path.Combine(ServerPath, "ACIClient", "Outbox")
    Private m_oSql As SqlServer.Server
    Private m_oCentral As Process
    Private m_nPort As Integer

    Friend Sub Prepare()
        If m_oCentral IsNot Nothing Then Return
        For Each strFolder In {Path.Combine(ServerPath, "Config"), LocalPath, CentralData, Outbox}
            Directory.CreateDirectory(strFolder)
        Next
        Using oKey = Registry.LocalMachine.CreateSubKey(InstallKey)
            oKey.SetValue("ServerPath", ServerPath)
            oKey.SetValue("LocalPath", LocalPath)
        End Using
        SetCredentials("admin", Password)
        m_nPort = FreePort()
        WriteACConfig("")
        m_oCentral = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" -port {1} -data ""{2}""", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CaptureServer.exe"), m_nPort, CentralData)) With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True})
        m_oCentral.StandardOutput.ReadLine()
        m_oSql = SqlServer.Program.Start(0, Path.Combine(Root, "Data"), "sa", Password)
        Dim oConfig As New DorvolinConfig()
        oConfig.SetDbmsSqlServer("127.0.0.1," & m_oSql.Port, "Capture", True, "sa", Password)
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Create()
            oDb.Open()
            For Each strSql In {"INSERT INTO Process (ProcessID, Name, UniqueID) VALUES (15000, 'Remote Synchronization Agent', 'acirsa.exe')",
                                "INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Description, Pwd, IsGroup) VALUES (1, 'Admin', 'Administrator', '', '', 0)",
                                "INSERT INTO ProfileRight VALUES (1, 3, 1)", "INSERT INTO ProfileRight VALUES (1, 1, 15000)", "UPDATE KGlobal SET UserTracking = 1"}
                oDb.Execute(strSql, False)
            Next
        End Using
        AddHandler AppDomain.CurrentDomain.DomainUnload,
            Sub(oSender, oArgs)
                m_oSql.Stop()
                m_oCentral.StandardInput.WriteLine()
                m_oCentral.WaitForExit(5000)
                Try
                    Directory.Delete(Root, True)
                Catch ex As IOException
                End Try
            End Sub
    End Sub

    ''' <summary>ACConfig.xml: the capture server's address, and what else ACIServer holds (Cache marks a central site).</summary>
    Friend Sub WriteACConfig(strInside As String, Optional nPort As Integer = 0)
        File.WriteAllText(Path.Combine(ServerPath, "Config", "ACConfig.xml"), String.Format("<ACConfig><ACIServer RemoteSite=""1"" URL=""http://127.0.0.1:{0}/"">{1}</ACIServer></ACConfig>", If(nPort = 0, m_nPort, nPort), strInside))
    End Sub

    ''' <summary>A port of this machine on which nothing listens (a capture server that is down).</summary>
    Friend Function FreePort() As Integer
        Dim oListener As New TcpListener(IPAddress.Loopback, 0)
        oListener.Start()
        FreePort = CType(oListener.LocalEndpoint, IPEndPoint).Port
        oListener.Stop()
    End Function

    ''' <summary>The user and password of the capture server, kept as the client keeps them.</summary>
    Friend Sub SetCredentials(strUser As String, strPassword As String)
        Using oKey = Registry.CurrentUser.CreateSubKey("Software\Galtarix Image Products\Ascent Capture\ACIClient")
            oKey.SetValue("User", strUser)
            oKey.SetValue("Password", Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(strPassword), Nothing, DataProtectionScope.CurrentUser)))
        End Using
    End Sub

    ''' <summary>Lets the windows of the test's thread work until the condition holds.</summary>
    Friend Sub WaitFor(oCondition As Func(Of Boolean), nSeconds As Integer)
        Dim oWatch = Stopwatch.StartNew()
        While Not oCondition()
            If oWatch.Elapsed.TotalSeconds > nSeconds Then Throw New TimeoutException()
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    ''' <summary>
    ''' Runs the agent as a user would (mono ACIRsa.exe ...) and returns its exit code. Mono now and then
    ''' aborts (exit 134) at the end of a single-instance run: the instance pipe, closed at the exit, wakes
    ''' a thread-pool thread while the runtime shuts down. Such a run is made again.
    ''' </summary>
    Friend Function RunAgent(strArgs As String, Optional nTimeoutSeconds As Integer = 60, Optional oWhileRunning As Action = Nothing) As Integer
        Dim oStart As New ProcessStartInfo("mono", String.Format("""{0}"" {1}", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ACIRsa.exe"), strArgs)) With {.UseShellExecute = False, .WorkingDirectory = Root}
        oStart.EnvironmentVariables("MONO_IOMAP") = "all"
        oStart.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & Path.Combine(Root, "EventLog")
        Using oProcess = Process.Start(oStart)
            If oWhileRunning IsNot Nothing Then oWhileRunning()
            If Not oProcess.WaitForExit(nTimeoutSeconds * 1000) Then
                oProcess.Kill()
                Throw New TimeoutException("ACIRsa.exe " & strArgs & " did not end.")
            End If
            If oProcess.ExitCode = 134 Then Return RunAgent(strArgs, nTimeoutSeconds, oWhileRunning)
            Return oProcess.ExitCode
        End Using
    End Function
End Module

Imports System.IO
Imports Galtarix.RENLETEC.Configuration

''' <summary>
''' The capture directory of the tests (its ServerFiles folder is ServerPath in the registry) and,
''' started when first asked for, one stubs/SqlServer on a free port for the customer's databases and
''' one for the product's own instance.
''' </summary>
Friend Module TestServers
    Friend Const User As String = "sa"
    Friend Const Password As String = "StandIn#1"
    ''' <summary>The login of the product's own instance: the configuration's fixed placeholder.</summary>
    Friend Const MsdePassword As String = "<msde-password>"
    Private m_oServer As SqlServer.Server
    Private m_oStandard As SqlServer.Server

    Friend ReadOnly ServerPath As String = CreateServerPath()

    Private Function CreateServerPath() As String
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "dbutil-tests-" & Guid.NewGuid().ToString("N"))
        Dim strServerPath As String = Path.Combine(strRoot, "ServerFiles")
        Directory.CreateDirectory(strServerPath)
        AscentInfo.SetRegistrySetting("ServerPath", strServerPath, True)
        AddHandler AppDomain.CurrentDomain.DomainUnload,
            Sub(oSender, oArgs)
                If m_oServer IsNot Nothing Then m_oServer.Stop()
                If m_oStandard IsNot Nothing Then m_oStandard.Stop()
                Try
                    Directory.Delete(strRoot, True)
                Catch ex As IOException
                End Try
            End Sub
        Return strServerPath
    End Function

    Friend ReadOnly Property ServerName As String
        Get
            If m_oServer Is Nothing Then
                m_oServer = SqlServer.Program.Start(0, Path.Combine(ServerPath, "Data"), User, Password)
            End If
            Return "127.0.0.1," & m_oServer.Port
        End Get
    End Property

    ''' <summary>
    ''' The product's own instance (the Standard configuration), which takes the configuration's own login.
    ''' </summary>
    Friend ReadOnly Property StandardName As String
        Get
            If m_oStandard Is Nothing Then
                m_oStandard = SqlServer.Program.Start(0, Path.Combine(ServerPath, "Standard"), User, MsdePassword)
            End If
            Return "127.0.0.1," & m_oStandard.Port
        End Get
    End Property
End Module

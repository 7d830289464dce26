Imports System.Text.RegularExpressions

Namespace Galtarix.UnattendedModules

    ''' <summary>How the unattended module runs: as a service (/SERVICE), silently (/s, /silent), its name and installer.</summary>
    Public Class ApplicationState
        Public Shared ReadOnly Property Instance As New ApplicationState()

        Public ReadOnly Property Service As Boolean
            Get
                Return Regex.IsMatch(Command(), "[/-]service\b", RegexOptions.IgnoreCase)
            End Get
        End Property

        Public ReadOnly Property Silent As Boolean
            Get
                Return Regex.IsMatch(Command(), "[/-](s|silent)\b", RegexOptions.IgnoreCase)
            End Get
        End Property

        Public Property ApplicationName As String
        Public Property ProjectInstaller As IProjectInstaller
    End Class

    ''' <summary>The installer of a module's service.</summary>
    Public Interface IProjectInstaller
        ReadOnly Property ServiceInstaller As System.ServiceProcess.ServiceInstaller
    End Interface

    ''' <summary>The module could not start (its reason is already reported).</summary>
    Public Class CouldNotStartException
        Inherits Exception

        Public Sub New(strMessage As String)
            MyBase.New(strMessage)
        End Sub
    End Class

    ''' <summary>The user cancelled the logon.</summary>
    Public Class LoginCancelledException
        Inherits Exception

        Public Sub New()
            MyBase.New("The logon was cancelled.")
        End Sub
    End Class

End Namespace

''' <summary>
''' An INI file of the installer (the upgrade flag file that /MSI_backup writes).
''' </summary>
Public Class IniFile

    Private ReadOnly m_strPath As String

    Public Sub New(ByVal strPath As String)
        m_strPath = strPath
    End Sub

    ''' <summary>
    ''' The whole file as text, for the log.
    ''' </summary>
    Public Function AsText() As String
        Return File.ReadAllText(m_strPath)
    End Function

End Class

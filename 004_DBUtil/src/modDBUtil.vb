Imports System.IO
Imports Galtarix.IObroVia

''' <summary>
''' The program's shared state and helpers: the Security Boost settings, the batch catalog that the
''' configuration names, the capture directory, messages, the user's logon and the batch count.
''' </summary>
Friend Module modDBUtil

    ''' <summary>
    ''' The Security Boost settings; created at start unless /patch runs.
    ''' </summary>
    Friend g_oACBoost As Galtarix.ACSBST.CBst

    ''' <summary>
    ''' The batch catalog over the administrative connection, opened once the connection is verified;
    ''' its Server and DatabaseName are those that the configuration names now.
    ''' </summary>
    Friend g_oBatchCatDBAdmin As BatchCatDbClientRtc

    Private m_strCaptureDirectory As String = ""

    ''' <summary>
    ''' The capture install directory, ending with a path separator; set by FindCaptureDirectory.
    ''' </summary>
    Friend ReadOnly Property CaptureDirectory As String
        Get
            Return m_strCaptureDirectory
        End Get
    End Property

    ''' <summary>
    ''' The capture directory is the folder that holds the server folder (ServerPath in the registry),
    ''' with its StationId, Bin and WrkInst folders. False when the server folder does not exist.
    ''' </summary>
    Friend Function FindCaptureDirectory() As Boolean
        Dim strServerPath As String = AscentInfo.ServerPath
        If String.IsNullOrEmpty(strServerPath) OrElse Not Directory.Exists(strServerPath) Then
            Return False
        End If
        Dim oParent As DirectoryInfo = Directory.GetParent(strServerPath.TrimEnd(Path.DirectorySeparatorChar, "\"c))
        If oParent Is Nothing Then
            Return False
        End If
        m_strCaptureDirectory = oParent.FullName.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        Return True
    End Function

    Friend Function GetIDorvolinConfig() As IDorvolinConfig
        Dim oConfig As New Galtarix.ObroVia.DorvolinConfig()
        oConfig.Password = "<config-password>"
        Return oConfig
    End Function

    Friend Function ShowMsgBox(ByVal strMessage As String, ByVal eStyle As MsgBoxStyle) As MsgBoxResult
        Return MsgBox(strMessage, eStyle, Galtarix.RENLETEC.Error.DorvolinResourceManager.ReplaceProductTokens(My.Application.Info.Title))
    End Function

    ''' <summary>
    ''' True when no database is installed yet (there is nobody to log on) or the user's logon is
    ''' accepted. A database that cannot be reached is reported and counts as a failed logon.
    ''' </summary>
    Friend Function UserLogin() As Boolean
        If Not GetIDorvolinConfig().IsDatabaseInstalled Then
            Return True
        End If
        Try
            Using oProfile As New Galtarix.PFCapture.ProfileCapture()
                oProfile.InitProfileCapture()
                Return oProfile.ValidateUser(True, Nothing, Nothing)
            End Using
        Catch ex As Exception
            ShowMsgBox(String.Format(My.Resources.BatchCatErr, Err.Number, ex.Message), MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The number of batches in the batch catalog.
    ''' </summary>
    Friend Function GetBatchesCount() As Integer
        Using oBatchCat As New BatchCatDbClientRtc
            Return oBatchCat.GetBatchCount()
        End Using
    End Function

    ''' <summary>
    ''' Writes strKey=strValue into section strSection of an INI file, creating the section or the
    ''' file where missing; the rest of the file stays as it is.
    ''' </summary>
    Friend Function WritePrivateProfileString(ByVal strSection As String, ByVal strKey As String, ByVal strValue As String, ByVal strFile As String) As Integer
        Dim oLines As New List(Of String)
        If File.Exists(strFile) Then
            oLines.AddRange(File.ReadAllLines(strFile))
        End If
        Dim nSection As Integer = oLines.FindIndex(Function(s) String.Equals(s.Trim(), "[" & strSection & "]", StringComparison.OrdinalIgnoreCase))
        If nSection < 0 Then
            oLines.Add("[" & strSection & "]")
            oLines.Add(strKey & "=" & strValue)
        Else
            Dim nLine As Integer = nSection + 1
            Do While nLine < oLines.Count AndAlso Not oLines(nLine).TrimStart().StartsWith("[")
                Dim nEquals As Integer = oLines(nLine).IndexOf("="c)
                If nEquals > 0 AndAlso String.Equals(oLines(nLine).Substring(0, nEquals).Trim(), strKey, StringComparison.OrdinalIgnoreCase) Then
                    oLines(nLine) = strKey & "=" & strValue
                    File.WriteAllLines(strFile, oLines)
                    Return 1
                End If
                nLine += 1
            Loop
            oLines.Insert(nLine, strKey & "=" & strValue)
        End If
        File.WriteAllLines(strFile, oLines)
        Return 1
    End Function

End Module

''' <summary>
''' The kinds of work on the databases of the repair and compact tab.
''' </summary>
Friend Class Constants_Renamed
    Friend Enum DatabaseRepairTypes
        Compact
        Repair
    End Enum
End Class

''' <summary>
''' Opens the help file beside the program at a topic.
''' </summary>
Friend Module Help
    Public Sub Show(ByVal nHelpID As Integer)
        Dim oHelp As New Galtarix.KHelpFinder.KChmHlpClass()
        oHelp.ShowHelp(Application.ExecutablePath, nHelpID)
    End Sub
End Module

''' <summary>
''' Sorts list items by their text, ignoring case.
''' </summary>
Friend Class ListViewItemComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Return String.Compare(CType(x, ListViewItem).Text, CType(y, ListViewItem).Text, StringComparison.CurrentCultureIgnoreCase)
    End Function
End Class

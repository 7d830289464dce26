' Keeps a site's ID, name and GUID taken from command-line switches in a three-line file under the
' server path. Save parses the switches and writes the file, the constructor reads it back if it
' exists, and CleanUp deletes it. Lines go in the order ID, name, GUID, so reading and writing
' must keep that order.
Imports System.Text.RegularExpressions
Imports System.IO

Friend Class clsSiteInformation
    Private m_nSiteID As Integer
    Private m_strSiteName As String
    Private m_strSiteGuid As String

    Public Sub New()
        If (File.Exists(Filename)) Then
            Using sr As New StreamReader(Filename)
                m_nSiteID = CInt(sr.ReadLine())
                m_strSiteName = sr.ReadLine()
                m_strSiteGuid = sr.ReadLine()
            End Using
        End If
    End Sub

    Public Sub Save()
        ' A quoted value may hold spaces, and the lazy match stops at the first closing quote:
        ' /sitename:"Main Office" gives Main Office. An unquoted value stops at whitespace:
        ' -SITENAME=North gives North.
        Dim sSiteName As Match = Regex.Match(Microsoft.VisualBasic.Command(), "[-/]sitename[:=](""(?<name>.*?)""|(?<name>\S*))", RegexOptions.IgnoreCase)
        ' Only digits are captured, with optional quotes, so -siteid:"12" gives 12.
        Dim sSiteId As Match = Regex.Match(Microsoft.VisualBasic.Command(), "[-/]siteid[:=]""?(?<id>\d+)""?", RegexOptions.IgnoreCase)
        ' Nothing is written unless both ID and name are present; the GUID is optional.
        If (sSiteId.Success AndAlso sSiteName.Success) Then
            m_nSiteID = CInt(sSiteId.Groups("id").Value)
            m_strSiteName = (sSiteName.Groups("name").Value)

            Dim sSiteGuid As Match = Regex.Match(Microsoft.VisualBasic.Command(), "[-/]siteguid[:=]""?(?<guid>[0-9a-f\-]*)""?", RegexOptions.IgnoreCase)

            ' If the GUID switch is absent, the group value is blank and a blank third line is
            ' written.
            m_strSiteGuid = sSiteGuid.Groups("guid").Value

            ' StreamWriter replaces any existing file.
            Using sw As New StreamWriter(Filename)
                sw.WriteLine(m_nSiteID)
                sw.WriteLine(m_strSiteName)
                sw.WriteLine(m_strSiteGuid)
            End Using
        End If
    End Sub

    Public ReadOnly Property SiteID As Integer
        Get
            Return m_nSiteID
        End Get
    End Property

    Public ReadOnly Property SiteName As String
        Get
            Return m_strSiteName
        End Get
    End Property

    Public ReadOnly Property SiteGuid As String
        Get
            Return m_strSiteGuid
        End Get
    End Property

    Public Sub CleanUp()
        ' File.Delete does not throw when the file is already gone.
        File.Delete(Filename)
    End Sub

    Private ReadOnly Property Filename As String
        Get
            Return Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath & "\Site.tmp"
        End Get
    End Property
End Class

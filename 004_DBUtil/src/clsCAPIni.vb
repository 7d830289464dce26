Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Text

Public Class clsCAPIni

    ' =============================================================
    ' === PRIVATE APIS ============================================
    ' =============================================================
    <DllImport("kernel32", charset:=CharSet.Unicode)>
    Private Shared Function GetPrivateProfileString(lpApplicationName As String, lpKeyName As String, lpDefault As String, lpReturnedString As StringBuilder, nSize As Integer, lpFileName As String) As Integer
    End Function

    <DllImport("kernel32", charset:=CharSet.Unicode)>
    Private Shared Function WritePrivateProfileString(lpApplicationName As String, lpKeyName As String, lpString As String, lpFileName As String) As Integer
    End Function

    Public Function CAPIniStringGet(strSection As String, strKey As String,
                                    strFile As String,
                                    Optional strDefault As String = "") As String
        Dim lSize As Integer
        ' Values longer than 511 characters come back truncated, because the API copies at most
        ' nSize - 1 characters plus the terminating null.
        Dim sb As New StringBuilder(512)

        ' we want to read from disk, not from cache
        CAPIniCacheClear(strFile)

        ' read from INI file
        lSize = GetPrivateProfileString(strSection, strKey, strDefault,
                                        sb, sb.Capacity, strFile)
        ' A missing section or key returns strDefault instead.
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Passing Nothing for section, key and value makes Windows flush its cached copy of the file,
    ''' so the next read sees what is on disk.
    ''' </summary>
    Private Sub CAPIniCacheClear(strFile As String)
        ' clear the INI cache for the specified file (call with Nothing for the
        ' file name to clear the cache for CA.INI)
        ' see KbArticle Q323268
        WritePrivateProfileString(Nothing, Nothing, Nothing, strFile)
    End Sub

End Class

Imports System.DirectoryServices

Friend Class clsSysUtil
    Private Const ADSI_WINNT As String = "WinNT://"

    Public Sub New()

    End Sub

    Public Shared Function GetUsers(strComputer As String) As List(Of String)
        Dim usersList As New List(Of String)

        strComputer = ADSI_WINNT & strComputer

        ' A computer or domain whose directory cannot be read (or a system without the WinNT
        ' provider) gives no users, which the caller reports.
        Try
            Using AdsiEntry As New DirectoryEntry(strComputer)
                Dim AdsiChildren As DirectoryEntries = AdsiEntry.Children
                For Each Child As DirectoryEntry In AdsiChildren
                    Try
                        If Child.SchemaClassName = "User" Then
                            usersList.Add(Child.Name)
                        End If
                    Finally
                        Child.Dispose()
                    End Try
                Next
            End Using
        Catch ex As Exception When TypeOf ex Is System.Runtime.InteropServices.COMException OrElse TypeOf ex Is UriFormatException
        End Try
        Return usersList
    End Function
End Class

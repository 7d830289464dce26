''' <summary>
''' The file calls of the installer helper in the form of the system's (kernel32) calls.
''' </summary>
Public NotInheritable Class Win32Wrapper

    ''' <summary>
    ''' Copies the file, over an existing one unless bFailIfExists is nonzero; returns nonzero on
    ''' success and throws with the reason when the copy fails.
    ''' </summary>
    Public Shared Function CopyFile(ByVal strExistingFileName As String, ByVal strNewFileName As String, ByVal bFailIfExists As Integer) As Integer
        File.Copy(strExistingFileName, strNewFileName, bFailIfExists = 0)
        Return 1
    End Function

End Class

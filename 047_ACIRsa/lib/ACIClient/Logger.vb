Namespace Galtarix.ACIClient

    ''' <summary>The capture user log: err.txt in LogFilePath, one line a message with its number.</summary>
    Public Class Logger
        Public Property LogFilePath As String

        Public Sub UserLogWriteString(nNumber As Integer, strMessage As String)
            Directory.CreateDirectory(LogFilePath)
            File.AppendAllText(Path.Combine(LogFilePath, "err.txt"), String.Format("{0}{1}{2}{1}{3}{4}", Date.Now, ControlChars.Tab, nNumber, strMessage, Environment.NewLine))
        End Sub
    End Class

End Namespace

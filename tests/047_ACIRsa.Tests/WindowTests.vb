Imports System.Windows.Forms

''' <summary>
''' The status window's jobs, in the program's own form. With the service installed on the machine the
''' window itself does not poll, so the tests' own clicks are the only work it does.
''' </summary>
Public Class WindowTests
    ''' <summary>
    ''' Only the key's existence matters; an empty key is enough for the form to act as if the
    ''' service is installed.
    ''' </summary>
    Private Const ServiceKey As String = "SYSTEM\CurrentControlSet\Services\ACIS Remote Synchronization Agent"

    Public Sub New()
        Prepare()
        ' GetClasses copies batch class files that tests place in this central folder.
        Directory.CreateDirectory(Path.Combine(CentralData, "BatchClasses"))
    End Sub

    <Fact>
    Public Sub CredentialsAreAskedAgainAfterAWrongPassword()
        ' The first answer is refused and the second is accepted. An empty queue at the end shows
        ' the dialog appeared exactly twice.
        Dim oPasswords As New Queue(Of String)({"wrong", Password})
        Registry.LocalMachine.CreateSubKey(ServiceKey).Dispose()
        ' The stored password "old" makes the first call fail with 401, which opens the dialog.
        SetCredentials("admin", "old")
        Try
            Using oForm As New frmMain()
                oForm.Show()
                oForm.statusToolStripMenuItem.PerformClick()
                AnswerCredentials(oPasswords, Sub() oForm.btnCredentials.PerformClick())
            End Using
        Finally
            ' The key is removed in Finally so no later test sees an installed service.
            Registry.LocalMachine.DeleteSubKey(ServiceKey)
        End Try
        Assert.Empty(oPasswords)
        Using oClient As New Galtarix.ACIClient.Client()
            ' No timer is left to answer a dialog here, so this call relies on the password
            ' accepted in the dialog having been stored.
            oClient.SynchronizeAdminIfNeeded(False)
        End Using
    End Sub

    <Fact>
    Public Sub RefusedCallAsksAgainAndIsMadeWithTheRightPassword()
        ' The call that is retried after the refusal must copy this file to the client's
        ' BatchClasses folder, as checked below.
        File.WriteAllText(Path.Combine(CentralData, "BatchClasses", "Receipts.xml"), "<BatchClass />")
        Dim oPasswords As New Queue(Of String)({"wrong", Password})
        SetCredentials("admin", "old")
        Try
            Using oForm As New frmMain()
                AnswerCredentials(oPasswords, Sub() Call New ServerConnect().GetClasses())
            End Using
        Finally
            SetCredentials("admin", Password)
        End Try
        Assert.Empty(oPasswords)
        Assert.True(File.Exists(Path.Combine(ServerPath, "ACIClient", "BatchClasses", "Receipts.xml")))
    End Sub

    <Fact>
    Public Sub CancelEndsTheRefusedCallWithoutMakingItAgain()
        Dim strLog = Path.Combine(ServerPath, "Logs", "ACIClient.log")
        SetCredentials("admin", "old")
        Try
            Using oForm As New frmMain()
                ' This takes a baseline of 401 lines, since the log may not exist yet or may
                ' already hold refusals from earlier tests.
                Dim nRefused = If(File.Exists(strLog), File.ReadAllLines(strLog).Count(Function(s) s.Contains(" 401 ")), 0)
                ' No password left: the dialog is cancelled, and the refusal reaches the caller.
                AnswerCredentials(New Queue(Of String)(), Sub() Assert.Throws(Of InvalidOperationException)(Sub() Call New ServerConnect().GetClasses()))
                ' Exactly one more refusal is expected, for example 4 before and 5 after, which
                ' shows the call was not made again after Cancel.
                Assert.Equal(nRefused + 1, File.ReadAllLines(strLog).Count(Function(s) s.Contains(" 401 ")))
            End Using
        Finally
            SetCredentials("admin", Password)
        End Try
    End Sub

    ''' <summary>Runs the job and answers each credentials dialog that it opens with the next password.</summary>
    Private Shared Sub AnswerCredentials(oPasswords As Queue(Of String), oJob As Action)
        ' This WinForms timer ticks on the job's thread only while a modal dialog loop pumps
        ' messages. Disposing it after the job stops any further answers.
        Using oTimer As New Timer With {.Interval = 50}
            AddHandler oTimer.Tick,
                Sub()
                    For Each oDialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.GetType().Name = "CredentialsForm" AndAlso f.Tag Is Nothing).ToList()
                        oDialog.Tag = "answered"
                        Dim aoBoxes = oDialog.Controls.OfType(Of TextBox)().ToArray()
                        ' This relies on the control order: the first text box is the user and the
                        ' second is the password.
                        aoBoxes(0).Text = "admin"
                        aoBoxes(1).Text = If(oPasswords.Count = 0, "", oPasswords.Dequeue())
                        ' An empty queue gives an empty password and Cancel; otherwise the answer
                        ' is OK. For the queue {"wrong", Password}, two dialogs each get OK.
                        oDialog.DialogResult = If(aoBoxes(1).Text.Length = 0, DialogResult.Cancel, DialogResult.OK)
                    Next
                End Sub
            oTimer.Start()
            oJob()
        End Using
    End Sub
End Class

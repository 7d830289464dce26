Imports System.Windows.Forms

''' <summary>
''' The status window's jobs, in the program's own form. The workers' reports and requests, which
''' come by WM_COPYDATA between processes on Windows, are handed to the form's ProcessMessage.
''' </summary>
Public Class WindowTests
    Public Sub New()
        Prepare()
    End Sub

    <Fact>
    Public Sub PollsOnTheScheduleOnceTheWorkersAreReadyAndTheyTransfer()
        Dim strClient = Path.Combine(ServerPath, "ACIClient")
        For Each strFolder In {"BatchClasses", "ToRemote"}
            Directory.CreateDirectory(Path.Combine(CentralData, strFolder))
        Next
        File.WriteAllText(Path.Combine(CentralData, "PollingSettings.xml"), String.Format("<PollingSettings RSAPollingStart=""{0:yyyy-MM-ddTHH:mm}:00"" RSAPollingInterval=""60"" />", Date.Now))
        File.WriteAllText(Path.Combine(CentralData, "BatchClasses", "Orders.xml"), "<BatchClass />")
        File.WriteAllText(Path.Combine(CentralData, "ToRemote", "41.xml"), "<Batch Id=""41"" />")
        File.WriteAllText(Path.Combine(Outbox, "21.xml"), "<Batch Id=""21"" />")
        File.WriteAllText(Path.Combine(Outbox, "22.xml"), "<Batch Id=""22"" />")
        Try
            Using oForm As New frmMain()
                oForm.Show()
                ' The tray menu's Status opens the window, which starts in the tray.
                oForm.statusToolStripMenuItem.PerformClick()
                oForm.ProcessMessage("2,13,1001_" & Guid.NewGuid().ToString())
                Assert.False(File.Exists(Path.Combine(strClient, "BatchClasses", "Orders.xml")))
                oForm.ProcessMessage("3,13,1002_" & Guid.NewGuid().ToString())
                Assert.True(oForm.tmrStatusCheck.Enabled)
                Assert.True(File.Exists(Path.Combine(strClient, "BatchClasses", "Orders.xml")))
                Assert.True(File.Exists(Path.Combine(strClient, "Admin.xml")))

                oForm.ProcessMessage("1,16,")
                Assert.Empty(Directory.GetFiles(Outbox))
                Assert.True(File.Exists(Path.Combine(CentralData, "Batches", "22.xml")))
                oForm.ProcessMessage("1,15,")
                Assert.True(File.Exists(Path.Combine(strClient, "Inbox", "41.xml")))
                Assert.Contains("Batch 41 received.", oForm.txtStatus.Text)

                oForm.btnHide.PerformClick()
                Assert.False(oForm.Visible)
            End Using
        Finally
            File.Delete(Path.Combine(CentralData, "PollingSettings.xml"))
        End Try
    End Sub

    <Fact>
    Public Sub CredentialsAreAskedAgainAfterAWrongPassword()
        Dim oPasswords As New Queue(Of String)({"wrong", Password})
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick,
            Sub()
                For Each oDialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.GetType().Name = "CredentialsForm" AndAlso f.Tag Is Nothing).ToList()
                    oDialog.Tag = "answered"
                    Dim aoBoxes = oDialog.Controls.OfType(Of TextBox)().ToArray()
                    aoBoxes(0).Text = "admin"
                    aoBoxes(1).Text = oPasswords.Dequeue()
                    oDialog.DialogResult = DialogResult.OK
                Next
            End Sub
        SetCredentials("admin", "old")
        Try
            Using oForm As New frmMain()
                oForm.Show()
                oForm.statusToolStripMenuItem.PerformClick()
                oTimer.Start()
                oForm.btnCredentials.PerformClick()
                oTimer.Dispose()
            End Using
            Assert.Empty(oPasswords)
            Using oClient As New Galtarix.ACIClient.Client()
                oClient.GetPollingSettings()
            End Using
        Finally
            SetCredentials("admin", Password)
        End Try
    End Sub
End Class

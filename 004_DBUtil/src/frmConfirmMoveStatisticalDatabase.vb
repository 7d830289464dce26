' Dialog that asks the user to confirm a move of the statistical database and collects how stats
' data should be handled. On load it shows the system question icon and lines up the text beside
' it. The selected move option and the delete flag are exposed as read-only properties for the
' caller.
#Region " Imports "
Option Explicit On
Option Strict On
#End Region

Partial Public Class frmConfirmMoveStatisticalDatabase
    Private Const cm_MoveOptions_HelpID As Integer = 163954

    Private Sub frmConfirmMoveStatisticalDatabase_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        PictureBox1.Image = Drawing.SystemIcons.Question.ToBitmap
        PictureBox1.Size = New Size(PictureBox1.Image.Width, PictureBox1.Image.Height)
        ' Places the label 10 pixels right of the resized icon so the two never overlap.
        Label1.Location = New Point(PictureBox1.Location.X + PictureBox1.Width + 10, Label1.Location.Y)
        btYes.Focus()
    End Sub

    ''' <summary>
    ''' Checks the radio buttons in order; when neither None nor CurrentBatches is checked, the
    ''' result falls through to All.
    ''' </summary>
    Friend ReadOnly Property StatsMoveOptions() As frmDataArchitecture.StatsMoveOptions
        Get
            If optStatsMoveNone.Checked = True Then
                Return frmDataArchitecture.StatsMoveOptions.None
            ElseIf optStatsMoveCurrentBatches.Checked = True Then
                Return frmDataArchitecture.StatsMoveOptions.CurrentBatches
            Else
                Return frmDataArchitecture.StatsMoveOptions.All
            End If
        End Get
    End Property

    Friend ReadOnly Property DeleteOldStatsData() As Boolean
        Get
            Return chkDeleteOldStatsData.Checked
        End Get
    End Property

    Private Sub btHelp_Click(sender As System.Object, e As System.EventArgs) Handles btHelp.Click
        ' Opens help at the topic id stored in the constant above.
        Help.Show(cm_MoveOptions_HelpID)
    End Sub
End Class

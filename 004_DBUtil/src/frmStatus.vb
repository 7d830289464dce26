''' <summary>
''' The progress window of the repair and compact tab: what is being processed and how far the work
''' has come.
''' </summary>
Friend Class frmStatus
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblStatus As New Label
    Private ReadOnly prgPercent As New ProgressBar

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 90)
        lblStatus.SetBounds(10, 10, 400, 40)
        prgPercent.SetBounds(10, 56, 400, 22)
        prgPercent.Maximum = 100
        Controls.Add(lblStatus)
        Controls.Add(prgPercent)
    End Sub

    Public Property StatusMessage As String
        Get
            Return lblStatus.Text
        End Get
        Set(value As String)
            lblStatus.Text = value
        End Set
    End Property

    ''' <summary>
    ''' The share of the work done, from 0 to 1.
    ''' </summary>
    Public Property Percent As Single
        Get
            Return prgPercent.Value / 100.0F
        End Get
        Set(value As Single)
            prgPercent.Value = CInt(Math.Max(0, Math.Min(1, value)) * 100)
        End Set
    End Property
End Class

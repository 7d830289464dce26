Imports System.Drawing

Namespace Galtarix.ACIClient

    ''' <summary>The credentials prompt of Client.ShowCredentialsDialog: user and password, OK and Cancel.</summary>
    Friend Class CredentialsForm
        Inherits Form

        ''' <summary>
        ''' The user box is a field, unlike the buttons, so the UserName property can still read it
        ''' after ShowDialog returns; the constructor fills it with the name it is given.
        ''' </summary>
        Private ReadOnly m_txtUser As New TextBox With {.Location = New Point(100, 12), .Width = 180}
        ''' <summary>
        ''' The typed password is masked on screen, but the Password property returns the text as
        ''' typed.
        ''' </summary>
        Private ReadOnly m_txtPassword As New TextBox With {.Location = New Point(100, 42), .Width = 180, .UseSystemPasswordChar = True}

        Friend Sub New(strUser As String)
            Text = "Capture Server Credentials"
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterScreen
            MinimizeBox = False
            MaximizeBox = False
            ClientSize = New Size(300, 110)
            m_txtUser.Text = strUser
            ' A button with a DialogResult closes the modal form with that result, which
            ' ShowCredentialsDialog compares with OK.
            Dim btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(124, 76)}
            Dim btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(205, 76)}
            Controls.AddRange(New Control() {New Label With {.Text = "User:", .Location = New Point(12, 15), .AutoSize = True}, m_txtUser,
                New Label With {.Text = "Password:", .Location = New Point(12, 45), .AutoSize = True}, m_txtPassword, btnOK, btnCancel})
            ' Enter and Esc press the same two buttons.
            AcceptButton = btnOK
            CancelButton = btnCancel
        End Sub

        Friend ReadOnly Property UserName As String
            Get
                ' The text is trimmed, so a user of only spaces reads as empty;
                ' ShowCredentialsDialog answers that with AuthDialogNewCredentialsNeeded.
                Return m_txtUser.Text.Trim()
            End Get
        End Property

        Friend ReadOnly Property Password As String
            Get
                ' The password is not trimmed, so any spaces around it are kept.
                Return m_txtPassword.Text
            End Get
        End Property
    End Class

End Namespace

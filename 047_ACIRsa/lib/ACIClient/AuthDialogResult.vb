Namespace Galtarix.ACIClient

    ''' <summary>
    ''' The outcome of Client.ShowCredentialsDialog. Its callers read it thus: the Credentials button
    ''' asks again on authDialogRetry, the refused calls of ServerConnect on
    ''' AuthDialogNewCredentialsNeeded (the same result: the server refused the credentials), and
    ''' ServerConnect makes the refused call again on AuthDialogOK (the server took the credentials).
    ''' </summary>
    Public Enum AuthDialogResult
        AuthDialogOK = 0
        authDialogRetry = 1
        AuthDialogNewCredentialsNeeded = authDialogRetry
        AuthDialogError = 3
        AuthDialogCanceledByUser = 4
    End Enum

End Namespace

Namespace Galtarix.ACIClient

    ''' <summary>The outcome of Client.ShowCredentialsDialog.</summary>
    Public Enum AuthDialogResult
        AuthDialogOK = 0
        authDialogRetry = 1
        AuthDialogNewCredentialsNeeded = 2
        AuthDialogError = 3
        AuthDialogCanceledByUser = 4
    End Enum

End Namespace

''' <summary>
''' A move of the data failed; the reason has already been shown and logged.
''' </summary>
Friend Class DatabaseMoveException
    Inherits Exception

    Public Sub New(ByVal strMessage As String, ByVal oInnerException As Exception)
        MyBase.New(strMessage, oInnerException)
    End Sub
End Class

''' <summary>
''' An input of the database configuration is invalid; the control has shown which.
''' </summary>
Friend Class DbInputsInvalidException
    Inherits Exception
End Class

''' <summary>
''' The authentication given for the database server is refused.
''' </summary>
Friend Class DbConfigInvalidAuthenticationException
    Inherits Exception
End Class

''' <summary>
''' The server named is the product's own instance, which cannot hold a moved database.
''' </summary>
Friend Class DbConfigInvalidSqlServerInstanceException
    Inherits Exception

    Public Sub New()
        MyBase.New(My.Resources.DatabaseNotSupported)
    End Sub
End Class

''' <summary>
''' The Security Boost settings could not be applied.
''' </summary>
Friend Class SecurityBoostException
    Inherits Exception
End Class

''' <summary>
''' An input of the Security Boost settings is invalid.
''' </summary>
Friend Class SecurityBoostInputException
    Inherits Exception

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub
End Class

''' <summary>
''' The batch is no longer in the batch catalog.
''' </summary>
Friend Class InvalidBatchIdException
    Inherits Exception
End Class

''' <summary>
''' The batch storage option cannot change while batches are in the catalog.
''' </summary>
Friend Class UnableToChangeDatabaseConfigurationException
    Inherits Exception

    Public Sub New()
        MyBase.New(My.Resources.DbConfigBatchesInProgress)
    End Sub
End Class

''' <summary>
''' Exception whose parameterless constructor carries the fixed message "absErrorServerNotSet"; the
''' other constructors pass a message, an inner exception or serialization data straight to
''' System.Exception.
''' </summary>
Public Class ServerNotSetException
    Inherits Global.System.Exception

    Public Sub New()
        MyBase.New("absErrorServerNotSet")
    End Sub


    Public Sub New(ByVal message As String)
        MyBase.New(message)
    End Sub
    Public Sub New(ByVal message As String, ByVal innerException As System.Exception)
        MyBase.New(message, innerException)
    End Sub
    Public Sub New(ByVal info As Runtime.Serialization.SerializationInfo, ByVal context As Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' Exception that wraps a message and an inner exception and adds a read-only ignorable flag. The
''' flag defaults to False and is fixed by the constructor.
''' </summary>
Public Class DatabaseIgnorableOperationException
    Inherits Exception

    Private m_bIgnorable As Boolean = False

    Public Sub New(ByVal bIgnorable As Boolean, ByVal strMessage As String, ByVal oInnerException As Exception)
        MyBase.New(strMessage, oInnerException)
        m_bIgnorable = bIgnorable
    End Sub

    Public ReadOnly Property IgnorableException() As Boolean
        Get
            Return m_bIgnorable
        End Get
    End Property
End Class

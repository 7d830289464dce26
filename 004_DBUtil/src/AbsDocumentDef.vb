Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' A document class of a batch class.
    ''' </summary>
    Public Class AbsDocumentDef

        Friend Sub New(ByVal nID As Integer, ByVal strName As String)
            ID = nID
            Name = strName
        End Sub

        Public ReadOnly Property ID As Integer
        Public ReadOnly Property Name As String

    End Class

End Namespace

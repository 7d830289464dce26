Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' The document classes of a batch class.
    ''' </summary>
    Public Class AbsDocumentDefColl
        Inherits System.Collections.ObjectModel.Collection(Of AbsDocumentDef)
    End Class

End Namespace

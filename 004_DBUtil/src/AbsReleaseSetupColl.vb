Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' The release setups of a document class.
    ''' </summary>
    Public Class AbsReleaseSetupColl
        Inherits System.Collections.ObjectModel.Collection(Of AbsReleaseSetup)
    End Class

End Namespace

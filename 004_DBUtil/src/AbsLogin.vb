Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' The entry to the batch catalog of the configured database: sessions on it, the site it
    ''' belongs to and the capture log.
    ''' </summary>
    Public NotInheritable Class AbsLogin

        Private Sub New()
        End Sub

        ''' <summary>
        ''' A session on the batch catalog; the caller closes it with CloseBatchCatDb.
        ''' </summary>
        Public Shared Function OpenOpsSession(ByVal nFlags As Integer) As AbsOpsSession
            Return New AbsOpsSession()
        End Function

        ''' <summary>
        ''' The site of the configured database (the first SiteInfo row).
        ''' </summary>
        Public Shared ReadOnly Property SiteInfo As AbsSiteInfo
            Get
                Return AbsSiteInfo.Read()
            End Get
        End Property

        ''' <summary>
        ''' Writes an entry into the capture log.
        ''' </summary>
        Public Shared Sub LogError(ByVal nSeverity As Integer, ByVal strSource As String, ByVal nLine As Integer, ByVal nPkg As Integer,
                                   ByVal nErr1 As Integer, ByVal nErr2 As Integer, ByVal nErr3 As Integer,
                                   ByVal strMsg1 As String, ByVal strMsg2 As String, ByVal strMsg3 As String)
            Dim oLog As New Galtarix.RENLETEC.Log.CaptureLog()
            oLog.LogError(strSource, nLine, nPkg, nErr1, nErr2, nErr3, strMsg1, strMsg2, strMsg3)
        End Sub

    End Class

End Namespace

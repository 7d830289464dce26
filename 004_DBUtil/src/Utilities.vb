''' <summary>
''' The work of the repair and compact tab, the error log, the licence check before a move and the
''' Security Boost settings. A module, so LogError is also reached without the module's name.
''' </summary>
Friend Module Utilities

    ''' <summary>
    ''' Shrinks the system database (the batch catalog) on its server.
    ''' </summary>
    Public Sub CompactBCDB()
        RunOnBatchCatalog("DBCC SHRINKDATABASE(0)")
    End Sub

    ''' <summary>
    ''' Checks the system database (the batch catalog) on its server.
    ''' </summary>
    Public Sub RepairBCDB()
        RunOnBatchCatalog("DBCC CHECKDB")
    End Sub

    Private Sub RunOnBatchCatalog(ByVal strStatement As String)
        Using oDb As New KdoDatabaseRtc
            oDb.OpenExclusive()
            oDb.Execute(strStatement, False)
        End Using
    End Sub

    ''' <summary>
    ''' Compacts the database of a batch (nBatchID at strLocation): the system database holds its data.
    ''' </summary>
    Public Sub CompactDB(ByVal strLocation As String, ByVal nBatchID As Integer)
        CompactBCDB()
    End Sub

    ''' <summary>
    ''' Writes the error to the capture log and, with bDisplay, shows it.
    ''' </summary>
    Public Sub LogError(ByVal nError As Integer, ByVal strSource As String, ByVal nLine As Integer, ByVal strMessage As String, ByVal bDisplay As Boolean)
        Try
            Dim oLog As New Galtarix.RENLETEC.Log.CaptureLog()
            oLog.LogError(strSource, nLine, 0, nError, 0, 0, strMessage)
        Catch ex As Exception
            ' A log that cannot be written does not hide the message below.
        End Try
        If bDisplay Then
            ShowMsgBox(strMessage, MsgBoxStyle.Exclamation)
        End If
    End Sub

    ''' <summary>
    ''' Whether the licence holds the feature; with bLogRefusal a missing feature is written to the log.
    ''' </summary>
    Public Function CheckFeatureLicense(ByVal nFeature As Integer, ByVal bLogRefusal As Boolean) As Boolean
        Dim bLicensed As Boolean = KdoLicence.HasFeature(nFeature)
        If Not bLicensed AndAlso bLogRefusal Then
            LogError(nFeature, "Utilities.CheckFeatureLicense", 0, KdoLicence.Refusal().Message, False)
        End If
        Return bLicensed
    End Function

    ''' <summary>
    ''' Stores the Security Boost settings: enabled or not, the account (domain\user, or the user alone
    ''' without a domain) and its password, and whether the batch image folder is protected.
    ''' </summary>
    Public Sub UpdateSecurityBoostConfig(ByVal bEnable As Boolean, ByVal strUserName As String, ByVal strPassword As String, ByVal bProtectBatchImageFolder As Boolean)
        g_oACBoost.SetBoost(bEnable, strUserName.TrimStart("\"c), strPassword, bProtectBatchImageFolder)
    End Sub

End Module

' Installs the database and moves system or statistics data according to a configuration object.
' Install sets the system instance and creates the database with the USGCB password flag. It then
' marks the configuration installed and opens an admin connection to write default values.
' ApplyChanges moves data only for a configuration that is not an Ascent Capture instance and has
' no batches in progress, and it runs the move through frmDataArchitecture. ApplyStatsChanges
' moves statistics only when they use a separate database. A True result means the move was run.
Imports Galtarix.IObroVia
Imports Galtarix.IKdoLib

Friend Class ctlStandard
    Inherits System.Windows.Forms.UserControl

    Public Function Install(ByVal oDorvolinConfig As IDorvolinConfig, ByVal bUSGCBCompliant As Boolean) As Boolean
        oDorvolinConfig.SetAcSystemInstance()
        ' Nothing here catches exceptions; a failure in any step propagates to the caller once the
        ' Using block has disposed the runtime object.
        Using oKdoRtc As New KdoDatabaseRtc
            oKdoRtc.USGCBPasswordCompliant = bUSGCBCompliant
            'Create the database
            oKdoRtc.Create()
            'Update the install control object
            oDorvolinConfig.IsDatabaseInstalled = True
            'Initialize the default values of the database
            oKdoRtc.OpenAdmin()
            oKdoRtc.InitDefaultValues()
            Return (True)
        End Using
    End Function

    Public Function ApplyChanges(ByVal oDorvolinConfig As IDorvolinConfig) As Boolean
        ' Both refusals return False: an Ascent Capture instance, or batches still in progress.
        If oDorvolinConfig.IsAscentCaptureInstance = False Then
            If CheckIfOkToMove(oDorvolinConfig) Then
                Dim oMoveTransaction As New KdoMoveTransaction
                ' The ComDisposer's Using block closes after the form's block, so the transaction
                ' outlives the form that performs the move.
                Using oCleaner As New ComDisposer(oMoveTransaction)
                    oMoveTransaction.InitializeACSystem()

                    Using frmDataArchitecture As New frmDataArchitecture()
                        frmDataArchitecture.ChangeAuthentication(True, Nothing, Nothing)
                        frmDataArchitecture.DoMove(oMoveTransaction)
                    End Using
                End Using
                Return True
            End If
            Return False
        End If
        Return False
    End Function

    Public Function ApplyStatsChanges(ByVal oDorvolinConfig As IDorvolinConfig, ByVal eStatsMoveOption As frmDataArchitecture.StatsMoveOptions, _
                                      ByVal bDeleteOldStatsData As Boolean) As Boolean
        If oDorvolinConfig.StatsUseSeparateDB Then
            ApplyStatsMove(eStatsMoveOption, bDeleteOldStatsData)
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub ApplyStatsMove(ByVal eStatsMoveOption As frmDataArchitecture.StatsMoveOptions, ByVal bDeleteOldStatsData As Boolean)
        Using frmDataArchitecture As New frmDataArchitecture()
            frmDataArchitecture.ChangeAuthentication(True, Nothing, Nothing)
            frmDataArchitecture.DoStatsMove(False, Nothing, eStatsMoveOption, bDeleteOldStatsData, False)
        End Using
    End Sub

    Private Function CheckIfOkToMove(ByVal oDorvolinConfig As IDorvolinConfig) As Boolean
        ' Passing False for the storage option means the batch count runs only when the
        ' configuration itself selects Oracle, Db2 or batch storage.
        Return clsDatabaseValidator.CheckBatchesInProgress(oDorvolinConfig, False)
    End Function

End Class

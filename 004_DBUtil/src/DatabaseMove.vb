Namespace Global.Galtarix.DBCopy

    ''' <summary>
    ''' Moves the system database to the target of a KdoMoveTransaction: every table of the schema
    ''' is copied inside one transaction of the target, then the configuration names the target.
    ''' Status reports each step and lets the listener cancel; Warning tells of what is not copied.
    ''' A target other than the product's own instance needs the enterprise licence.
    ''' </summary>
    Public Class DatabaseMove
        Implements IDisposable

        Public Event Status(ByVal strMsg As String, ByRef bCancel As Boolean)
        Public Event Warning(ByVal strWarning As String)

        Private m_bHasEnterpriseLicense As Boolean

        ''' <summary>
        ''' Set to stop the move at its next step.
        ''' </summary>
        Public Property Cancel As Boolean

        ''' <summary>
        ''' What the caller found licensed, and the licence server confirms (feature 15).
        ''' </summary>
        Public Property HasEnterpriseLicense As Boolean
            Get
                Return m_bHasEnterpriseLicense AndAlso KdoLicence.HasFeature(KdoLicence.EnterpriseFeature)
            End Get
            Set(ByVal value As Boolean)
                m_bHasEnterpriseLicense = value
            End Set
        End Property

        Public Sub Move(ByVal oTransaction As KdoMoveTransaction)
            If Not oTransaction.IsACSystem AndAlso Not HasEnterpriseLicense Then
                Throw KdoLicence.Refusal()
            End If

            Dim oTables As New List(Of String)(KdoDatabaseRtc.SystemTables)
            If Not New Galtarix.ObroVia.DorvolinConfig().StatsUseSeparateDB Then
                oTables.AddRange(KdoDatabaseRtc.StatsTables)
            End If

            Using oSource As New KdoDatabaseRtc()
                oSource.Open()
                Report(String.Format("Opening the database {0} on {1}.", oTransaction.Database, oTransaction.Server))
                Dim oTarget As KdoDatabase = oTransaction.OpenTarget()
                Try
                    oTarget.BeginTransaction()
                    For Each strTable As String In oTables
                        Report(String.Format("Copying {0}.", strTable))
                        CopyTable(oSource, oTarget, strTable)
                    Next
                    oTarget.CommitTransaction()
                Finally
                    oTarget.Close()
                End Try
                oSource.Close()
            End Using

            oTransaction.ApplyConfiguration()
            Report(String.Format("The database was moved to {0} on {1}.", oTransaction.Database, oTransaction.Server))
        End Sub

        ''' <summary>
        ''' Copies the rows of a table, column by column as the target has them; a table or a column
        ''' that the source lacks is left empty with a warning.
        ''' </summary>
        Private Sub CopyTable(ByVal oSource As KdoDatabase, ByVal oTarget As KdoDatabase, ByVal strTable As String)
            If Not oSource.TableExists(strTable) Then
                RaiseEvent Warning(String.Format("The table {0} is missing in the source database; it stays empty.", strTable))
                Return
            End If
            Dim oSourceTable As DorvolinTable = oSource.Schema.Table(strTable)
            Dim oSourceFields As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To oSourceTable.FieldCount - 1
                oSourceFields.Add(oSourceTable.Field(i).Name)
            Next
            Dim oTargetTable As DorvolinTable = oTarget.Schema.Table(strTable)
            Dim oFields As New List(Of String)
            For i As Integer = 0 To oTargetTable.FieldCount - 1
                If oSourceFields.Contains(oTargetTable.Field(i).Name) Then
                    oFields.Add(oTargetTable.Field(i).Name)
                Else
                    RaiseEvent Warning(String.Format("The column {0}.{1} is missing in the source database; it stays empty.", strTable, oTargetTable.Field(i).Name))
                End If
            Next

            Dim oRows As KdoRecordset = oSource.OpenBufferedTable(strTable)
            Dim oInsert As KdoRecordset = oTarget.OpenTableForInsert(strTable)
            Do While Not oRows.EOF
                oInsert.AddNew()
                For Each strField As String In oFields
                    oInsert.FieldValue(strField) = oRows.FieldValue(strField)
                Next
                oInsert.Update()
                oRows.MoveNext()
            Loop
            oInsert.Close()
            oRows.Close()
        End Sub

        ''' <summary>
        ''' Raises Status; a cancel from the listener or from Cancel ends the move with the cancel error (122).
        ''' </summary>
        Private Sub Report(ByVal strMessage As String)
            Dim bCancel As Boolean = False
            RaiseEvent Status(strMessage, bCancel)
            If bCancel OrElse Cancel Then
                Throw KdoErrors.Create(KdoErrors.UserCanceled, "The database move was canceled.")
            End If
        End Sub

        ''' <summary>
        ''' A move that still runs stops at its next step.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Cancel = True
        End Sub

    End Class

End Namespace

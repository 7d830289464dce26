' Shows and edits the batches of a batch catalog and the release settings of a selected batch. A
' single ops session is opened in the constructor, shared by every method, and closed in Dispose.
' LoadBatches fills a ListView from a separate catalog client. SetSelectedBatch must succeed
' before the GetSel*, DBRead, DBWrite and GetSelBatchDocClasses calls, because they all read the
' stored batch info. Each database method locks the batch, works through its document definitions
' and release setups, and unlocks it again on both the normal and the error path.
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports Galtarix.AbsDB

Partial Friend Class BatchInfoEditor
    Implements IDisposable

    ''' <summary>
    ''' Holds the selected batch. Only SetSelectedBatch assigns it, and it stays Nothing until that
    ''' call succeeds.
    ''' </summary>
    Private m_oAbsBatchInfo As Galtarix.AbsDB.AbsBatchInfo
    ''' <summary>
    ''' Opened once in the constructor and shared by all batch work. Dispose closes the catalog
    ''' database and releases the COM object.
    ''' </summary>
    Private m_oAbsOps As Galtarix.AbsDB.AbsOpsSession

    Public Sub New()

        m_oAbsOps = AbsLogin.OpenOpsSession(0)

    End Sub

    ''' <summary>
    ''' Clears the list first, then adds one row per catalog batch with the columns name, class,
    ''' process name and status text, and keeps ExternalBatchID on the item's Tag.
    ''' </summary>
    Public Sub LoadBatches(ByRef lstBIE As System.Windows.Forms.ListView)

        Dim oBcRowColl As Galtarix.Collection.IDorvolinCollection
        Dim oBcRow As BCDBCom.BatchCatalogRow
        Dim oListItem As System.Windows.Forms.ListViewItem
        Dim nStatus As Integer
        Dim sStatus As String
        Dim oBatchCatRTC As BatchCatDbClientRtc = Nothing

        lstBIE.Items.Clear()

        Try
            ' Created inside the Try so the Finally block disposes it even when GetBatches or a
            ' status lookup throws.
            oBatchCatRTC = New BatchCatDbClientRtc
            oBcRowColl = oBatchCatRTC.GetBatches
            For Each oBcRow In oBcRowColl
                oListItem = lstBIE.Items.Add(oBcRow.BatchName)
                oListItem.SubItems.Add(oBcRow.ClassName)
                oListItem.SubItems.Add(oBatchCatRTC.GetProcessName(oBcRow.ProcessID))
                With oBcRow
                    nStatus = .State
                    ' An unknown state throws an ArgumentException out of the loop, which leaves
                    ' the list only partly filled.
                    sStatus = BatchInfoEditor.GetStatusString(nStatus)
                    .State = nStatus
                End With
                oListItem.SubItems.Add(sStatus)
                oListItem.Tag = oBcRow.ExternalBatchID
            Next
        Finally
            If oBatchCatRTC IsNot Nothing Then
                oBatchCatRTC.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Maps each listed state code to a resource string, with 4 and 512 both giving InProgress. Any
    ''' other value throws rather than returning a blank status.
    ''' </summary>
    Private Shared Function GetStatusString(ByRef nStatus As Integer) As String
        Select Case nStatus
            Case 64
                Return My.Resources.Completed
            Case 2
                Return My.Resources.Ready
            Case 4, 512
                Return My.Resources.InProgress
            Case 8
                Return My.Resources.Suspended
            Case 32
                Return My.Resources.ErrorMessage
            Case 128
                Return My.Resources.Reserved
            Case Else
                Throw New ArgumentException("Invalid parameter passed to GetStatusString (nStatus = " & nStatus.ToString(), "nStatus")
        End Select
    End Function

    ''' <summary>
    ''' If the lookup returns Nothing or a batch with an empty name, InvalidBatchIdException is
    ''' thrown and the previous selection is kept.
    ''' </summary>
    Public Sub SetSelectedBatch(ByVal lBatchId As Integer)

        Dim oBatchInfo As Galtarix.AbsDB.AbsBatchInfo = m_oAbsOps.GetBatchInfo(lBatchId)
        If oBatchInfo Is Nothing OrElse String.IsNullOrEmpty(oBatchInfo.Name) Then
            Throw New InvalidBatchIdException
        End If
        m_oAbsBatchInfo = oBatchInfo

    End Sub

    Public Function GetSelBatchClass() As String
        Return m_oAbsBatchInfo.BatchClassName
    End Function

    Public Function GetSelBatchState() As AbsBatchState
        Return m_oAbsBatchInfo.State
    End Function

    Public Function GetSelBatchStatusString() As String

        Return GetStatusString(m_oAbsBatchInfo.State)

    End Function

    Public Function GetSelBatchRelVer() As Integer
        Return m_oAbsBatchInfo.RelVersion
    End Function

    ''' <summary>
    ''' Clears all four outputs first, so an unmatched document class or an empty setup collection
    ''' returns empty strings. Only the first release setup of the first matching definition is
    ''' read. Errors propagate to the caller, but the lock is still released.
    ''' </summary>
    Public Sub DBRead(ByRef DocClassName As String, ByRef ConnectString As String, ByRef ImageRelDir As String, ByRef OCRFTRelDir As String, ByRef PDFRelDir As String)

        Dim oBatch As Galtarix.AbsDB.AbsBatch = Nothing
        Dim oAbsDocumentDefColl As Galtarix.AbsDB.AbsDocumentDefColl
        Dim oAbsDocumentDef As Galtarix.AbsDB.AbsDocumentDef
        Dim oAbsReleaseSetup As Galtarix.AbsDB.AbsReleaseSetup
        Dim oAbsReleaseSetupColl As Galtarix.AbsDB.AbsReleaseSetupColl

        ConnectString = String.Empty
        ImageRelDir = String.Empty
        OCRFTRelDir = String.Empty
        PDFRelDir = String.Empty

        ' Called before the Try, so a failed lock leaves nothing to unlock.
        oBatch = m_oAbsOps.LockBatch(m_oAbsBatchInfo, 8)
        Try
            oAbsDocumentDefColl = oBatch.BatchDef.GetDocumentDefColl(2, 1)
            For Each oAbsDocumentDef In oAbsDocumentDefColl
                If oAbsDocumentDef.Name = DocClassName Then
                    oAbsReleaseSetupColl = oBatch.BatchDef.GetReleaseSetupCollFromDocDef(oAbsDocumentDef, 2, 2)
                    For Each oAbsReleaseSetup In oAbsReleaseSetupColl
                        ConnectString = oAbsReleaseSetup.ConnectString
                        ImageRelDir = oAbsReleaseSetup.ReleaseDir
                        OCRFTRelDir = oAbsReleaseSetup.TextFileDir
                        PDFRelDir = oAbsReleaseSetup.GaltarixPDFDir
                        Exit For
                    Next
                    Exit For
                End If
            Next
        Finally
            UnlockBatch(oBatch)
        End Try

    End Sub

    ''' <summary>
    ''' Only the first definition whose name matches is updated. A definition without a release
    ''' setup is left unchanged without reporting an error.
    ''' </summary>
    Public Sub DBWrite(ByRef DocClassName As String, ByRef ConnectString As String, ByRef ImageRelDir As String, ByRef OCRFTRelDir As String, ByRef PDFRelDir As String)

        Dim oBatch As Galtarix.AbsDB.AbsBatch = Nothing
        Dim oAbsDocumentDefColl As Galtarix.AbsDB.AbsDocumentDefColl
        Dim oAbsDocumentDef As Galtarix.AbsDB.AbsDocumentDef
        Dim oAbsReleaseSetup As Galtarix.AbsDB.AbsReleaseSetup
        Dim bReleaseSetup As Boolean

        Try
            bReleaseSetup = False
            oBatch = m_oAbsOps.LockBatch(m_oAbsBatchInfo, 8)
            oAbsDocumentDefColl = oBatch.BatchDef.GetDocumentDefColl(2, 2)
            For Each oAbsDocumentDef In oAbsDocumentDefColl
                If oAbsDocumentDef.Name = DocClassName Then
                    oAbsReleaseSetup = oBatch.BatchDef.GetReleaseSetup(oAbsDocumentDef)
                    bReleaseSetup = True
                    If oAbsReleaseSetup IsNot Nothing Then
                        ' The four setup properties are assigned inside a transaction. If an
                        ' exception skips EndTransaction, the Finally block cancels the open
                        ' transaction instead.
                        m_oAbsOps.AllowBatchClassUpdates = True
                        m_oAbsOps.BeginTransaction()
                        oAbsReleaseSetup.ConnectString = ConnectString
                        oAbsReleaseSetup.ReleaseDir = ImageRelDir
                        oAbsReleaseSetup.TextFileDir = OCRFTRelDir
                        oAbsReleaseSetup.GaltarixPDFDir = PDFRelDir
                        m_oAbsOps.EndTransaction()
                    End If
                    Exit For
                End If
            Next

            UnlockBatch(oBatch)
            ' Clearing the reference after the normal unlock stops the Finally block from
            ' unlocking the same batch a second time.
            oBatch = Nothing
        Catch COMEx As COMException
            ShowMsgBox(COMEx.Message, MsgBoxStyle.Exclamation)
        Finally
            If m_oAbsOps.InTransaction Then
                m_oAbsOps.CancelTransaction()
            End If
            If oBatch IsNot Nothing Then
                UnlockBatch(oBatch)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' On a COM error the message is shown and the names collected so far are returned, so the
    ''' caller can get an empty or partial list instead of an exception.
    ''' </summary>
    Public Function GetSelBatchDocClasses() As List(Of String)

        Dim oBatch As Galtarix.AbsDB.AbsBatch
        Dim oAbsDocumentDefColl As Galtarix.AbsDB.AbsDocumentDefColl
        Dim oAbsDocumentDef As Galtarix.AbsDB.AbsDocumentDef
        Dim oDocClassList As New List(Of String)

        Try
            oBatch = m_oAbsOps.LockBatch(m_oAbsBatchInfo, 8)
            Try
                oAbsDocumentDefColl = oBatch.BatchDef.GetDocumentDefColl(2, 1)
                For Each oAbsDocumentDef In oAbsDocumentDefColl
                    oDocClassList.Add(oAbsDocumentDef.Name)
                Next
            Finally
                UnlockBatch(oBatch)
            End Try
        Catch COMEx As COMException
            ShowMsgBox(COMEx.Message, MsgBoxStyle.Exclamation)
        End Try

        GetSelBatchDocClasses = oDocClassList

    End Function

    Private Sub UnlockBatch(ByVal oBatch As Galtarix.AbsDB.AbsBatch)
        m_oAbsOps.UnlockBatch(oBatch)
    End Sub

    ''' <summary>
    ''' Reads DataLen characters, one FileGet per character, from positions two bytes apart. For
    ''' example, StartByte 10 and DataLen 3 read at positions 10, 12 and 14 and join the three
    ''' results.
    ''' </summary>
    Private Function ReadStringFromFile(ByRef hFile As Short, ByRef StartByte As Short, ByRef DataLen As Short) As String
        Dim Result As String
        Dim TempString As String
        Dim i As Integer

        Result = String.Empty

        For i = 0 To DataLen - 1
            TempString = Space(1)
            'UPGRADE_WARNING: Get was upgraded to FileGet and has a new behavior. vbNullChar may be returned to indicate that the value is a null string.
            Call FileGet(hFile, TempString, CLng(StartByte + (i * 2))) 'Convert to Unicode.
            Result += TempString
        Next i

        Return Result

    End Function

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The session is only closed when called through Dispose(), not on the finalizer path. The
        ' flag is set in every case, so a repeated call does nothing.
        If Not disposedValue Then
            If disposing Then
                If m_oAbsOps IsNot Nothing Then
                    m_oAbsOps.CloseBatchCatDb()
                    ' Releasing the runtime wrapper explicitly frees the COM session now instead
                    ' of waiting for garbage collection.
                    If Marshal.IsComObject(m_oAbsOps) Then Marshal.ReleaseComObject(m_oAbsOps)
                End If
            End If
        End If
        disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

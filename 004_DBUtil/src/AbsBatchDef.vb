Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' The batch class of a locked batch: its document classes and their release setups.
    ''' </summary>
    Public Class AbsBatchDef

        Private ReadOnly m_oSession As AbsOpsSession
        Private ReadOnly m_nBatchDefID As Integer

        Friend Sub New(ByVal oSession As AbsOpsSession, ByVal nBatchDefID As Integer)
            m_oSession = oSession
            m_nBatchDefID = nBatchDefID
        End Sub

        ''' <summary>
        ''' The document classes of the batch class in the order of their ids. The flags choose
        ''' the view of the original library; every view holds all document classes here.
        ''' </summary>
        Public Function GetDocumentDefColl(ByVal nFlags1 As Integer, ByVal nFlags2 As Integer) As AbsDocumentDefColl
            Dim oColl As New AbsDocumentDefColl()
            Dim oRs As KdoRecordset = m_oSession.Database.QueryParameters("SELECT DocumentDefID, Name FROM DocumentDef WHERE BatchDefID = @p0 ORDER BY DocumentDefID", m_nBatchDefID)
            Do While Not oRs.EOF
                oColl.Add(New AbsDocumentDef(oRs.FieldValueLong(0), oRs.FieldValueString(1)))
                oRs.MoveNext()
            Loop
            Return oColl
        End Function

        ''' <summary>
        ''' The release setups of the document class in the order of their ids.
        ''' </summary>
        Public Function GetReleaseSetupCollFromDocDef(ByVal oDocumentDef As AbsDocumentDef, ByVal nFlags1 As Integer, ByVal nFlags2 As Integer) As AbsReleaseSetupColl
            Dim oColl As New AbsReleaseSetupColl()
            Dim oRs As KdoRecordset = m_oSession.Database.QueryParameters("SELECT ReleaseSetupID, ConnectString, ReleaseDir, TextFileDir, PDFDir FROM ReleaseSetup WHERE DocumentDefID = @p0 ORDER BY ReleaseSetupID", oDocumentDef.ID)
            Do While Not oRs.EOF
                oColl.Add(New AbsReleaseSetup(m_oSession, oRs.FieldValueLong(0), oRs.FieldValueString(1), oRs.FieldValueString(2), oRs.FieldValueString(3), oRs.FieldValueString(4)))
                oRs.MoveNext()
            Loop
            Return oColl
        End Function

        ''' <summary>
        ''' The first release setup of the document class, or Nothing when it has none.
        ''' </summary>
        Public Function GetReleaseSetup(ByVal oDocumentDef As AbsDocumentDef) As AbsReleaseSetup
            Dim oColl As AbsReleaseSetupColl = GetReleaseSetupCollFromDocDef(oDocumentDef, 0, 0)
            If oColl.Count = 0 Then
                Return Nothing
            End If
            Return oColl(0)
        End Function

    End Class

End Namespace

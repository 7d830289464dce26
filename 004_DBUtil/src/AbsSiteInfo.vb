Namespace Global.Galtarix.AbsDB

    ''' <summary>
    ''' The site of the batch catalog (SiteInfo): its id, name and GUID. Update writes the id and the
    ''' name back.
    ''' </summary>
    Public Class AbsSiteInfo

        ''' <summary>
        ''' SiteInfoID of the row that Read took, so Update writes back to that same row.
        ''' </summary>
        Private m_nRowID As Integer

        Public Property SiteID As Short
        Public Property SiteName As String
        Public Property SiteGUID As String

        ''' <summary>
        ''' Opens its own connection and takes the row with the lowest SiteInfoID; an empty SiteInfo
        ''' table throws.
        ''' </summary>
        Friend Shared Function Read() As AbsSiteInfo
            Using oDb As New KdoDatabase()
                oDb.Open()
                Dim oRs As KdoRecordset = oDb.QueryParameters("SELECT SiteInfoID, SiteID, SiteName, SiteGUID FROM SiteInfo ORDER BY SiteInfoID")
                If oRs.EOF Then
                    Throw KdoErrors.Create(KdoErrors.General, "The database holds no site.")
                End If
                ' CShort throws an OverflowException when the stored SiteID lies outside the Short
                ' range.
                Return New AbsSiteInfo With {.m_nRowID = oRs.FieldValueLong(0), .SiteID = CShort(oRs.FieldValueLong(1)),
                    .SiteName = oRs.FieldValueString(2), .SiteGUID = oRs.FieldValueString(3)}
            End Using
        End Function

        Public Sub Update()
            Using oDb As New KdoDatabase()
                oDb.Open()
                ' Writes only SiteID and SiteName, so a changed SiteGUID stays unsaved; the write
                ' uses its own connection, outside any session transaction.
                oDb.ExecuteParameters("UPDATE SiteInfo SET SiteID = @p0, SiteName = @p1 WHERE SiteInfoID = @p2", CInt(SiteID), SiteName, m_nRowID)
            End Using
        End Sub

    End Class

End Namespace

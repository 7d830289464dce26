Imports System.IO

Namespace Global.Galtarix.DBCopy

    ''' <summary>
    ''' Exports the catalog of the configured database (the settings, the site, the modules and the
    ''' batch classes with their document classes and release setups) to the XML database file
    ''' AcisDb.xml in the server folder, a DataSet with its schema that part 049's XML connection
    ''' opens.
    ''' </summary>
    Public Class AcisDbXmlConverter
        Implements IDisposable

        Public Shared ReadOnly Property CatalogTables As String() = {"KGlobal", "SiteInfo", "Process", "BatchDef", "DocumentDef", "ReleaseSetup"}

        Public Shared ReadOnly Property CatalogFile As String
            Get
                Return Path.Combine(Galtarix.RENLETEC.Configuration.AscentInfo.ServerPath, "AcisDb.xml")
            End Get
        End Property

        Public Sub SimpleExportCatalogToXml()
            Dim oDataSet As New DataSet("AcisDb")
            Using oDb As New KdoDatabase()
                oDb.Open()
                For Each strTable As String In CatalogTables
                    Dim oSchema As DorvolinTable = oDb.Schema.Table(strTable)
                    Dim oTable As DataTable = oDataSet.Tables.Add(strTable)
                    For i As Integer = 0 To oSchema.FieldCount - 1
                        oTable.Columns.Add(oSchema.Field(i).Name, GetType(String))
                    Next
                    Dim oRs As KdoRecordset = oDb.OpenBufferedTable(strTable)
                    Do While Not oRs.EOF
                        Dim oRow As DataRow = oTable.NewRow()
                        For i As Integer = 0 To oSchema.FieldCount - 1
                            oRow(i) = oRs.FieldValueString(oSchema.Field(i).Name)
                        Next
                        oTable.Rows.Add(oRow)
                        oRs.MoveNext()
                    Loop
                Next
            End Using
            oDataSet.WriteXml(CatalogFile, XmlWriteMode.WriteSchema)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub

    End Class

End Namespace

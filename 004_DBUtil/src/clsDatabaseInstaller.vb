' Installs the database either by creating a new one or by adopting an existing one, then runs the
' same finishing steps for both. Each public entry point stores the caller's config, sets password
' compliance on the database object before the create or initialize call, and records which path
' was taken. Finishing marks the config installed, opens the database as admin to load default
' values, closes it, and exports the catalog to XML. Dispose releases the database object.
Imports Galtarix.IObroVia
Imports Galtarix.DBCopy
Imports Galtarix.DatabaseMaintenance

Friend Class clsDatabaseInstaller
    Implements IDisposable

    Private m_oConfig As IDorvolinConfig
    Private m_oDatabase As KdoDatabaseRtc

    Public Sub New()
        m_oDatabase = New KdoDatabaseRtc

        ' Initialize the activate password
        m_oDatabase.ActivatePassword = "<ACTIVATE_PASSWORD>"
    End Sub

    Public Sub InstallExistingDatabase(ByRef oDorvolinConfig As IDorvolinConfig,
                                        bUSGCBPasswordCompliant As Boolean)

        m_oConfig = oDorvolinConfig

        ' set this before next line
        m_oDatabase.USGCBPasswordCompliant = bUSGCBPasswordCompliant
        m_oDatabase.InitializeExistingDatabase()

        ' False marks an adopted database, as opposed to the True set by CreateDatabase.
        oDorvolinConfig.IsCreatedDatabase = False

        FinishInstallation()

    End Sub

    Public Sub CreateDatabase(ByRef oDorvolinConfig As IDorvolinConfig,
                                bUSGCBPasswordCompliant As Boolean)

        m_oConfig = oDorvolinConfig

        ' set this before next line
        m_oDatabase.USGCBPasswordCompliant = bUSGCBPasswordCompliant
        m_oDatabase.Create()

        oDorvolinConfig.IsCreatedDatabase = True

        FinishInstallation()
    End Sub

    ''' <summary>
    ''' The installed flag is set before defaults are loaded, and the catalog export comes last.
    ''' </summary>
    Private Sub FinishInstallation()
        m_oConfig.IsDatabaseInstalled = True

        InitializeDefaultValues()
        ExportCatalogToXml()

    End Sub

    Private Sub InitializeDefaultValues()
        m_oConfig.IsDatabaseInstalled = True

        m_oDatabase.OpenAdmin()
        m_oDatabase.InitDefaultValues()
        m_oDatabase.Close()
    End Sub

    Private Sub ExportCatalogToXml()
        ' Using disposes the converter even if the export throws.
        Using oAcisDbConverter As New AcisDbXmlConverter()
            oAcisDbConverter.SimpleExportCatalogToXml()
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oDatabase.Dispose()
    End Sub
End Class

Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The program's texts (My\Resources.resx). A module, so its members read both as
    ''' My.Resources.Resources.X and as My.Resources.X.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("DBUtil.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property BIFBatchHasBeenDeleted() As String
            Get
                Return ResourceManager.GetString("BIFBatchHasBeenDeleted", Culture)
            End Get
        End Property

        Friend ReadOnly Property BatchCatAlreadyExists() As String
            Get
                Return ResourceManager.GetString("BatchCatAlreadyExists", Culture)
            End Get
        End Property

        Friend ReadOnly Property BatchCatErr() As String
            Get
                Return ResourceManager.GetString("BatchCatErr", Culture)
            End Get
        End Property

        Friend ReadOnly Property BatchInProgress() As String
            Get
                Return ResourceManager.GetString("BatchInProgress", Culture)
            End Get
        End Property

        Friend ReadOnly Property BeginDatabaseMove() As String
            Get
                Return ResourceManager.GetString("BeginDatabaseMove", Culture)
            End Get
        End Property

        Friend ReadOnly Property CancelChangesDlg() As String
            Get
                Return ResourceManager.GetString("CancelChangesDlg", Culture)
            End Get
        End Property

        Friend ReadOnly Property CancelChangesPrompt() As String
            Get
                Return ResourceManager.GetString("CancelChangesPrompt", Culture)
            End Get
        End Property

        Friend ReadOnly Property CannotEditBatch() As String
            Get
                Return ResourceManager.GetString("CannotEditBatch", Culture)
            End Get
        End Property

        Friend ReadOnly Property Compact() As String
            Get
                Return ResourceManager.GetString("Compact", Culture)
            End Get
        End Property

        Friend ReadOnly Property CompleteDatabaseMove() As String
            Get
                Return ResourceManager.GetString("CompleteDatabaseMove", Culture)
            End Get
        End Property

        Friend ReadOnly Property Completed() As String
            Get
                Return ResourceManager.GetString("Completed", Culture)
            End Get
        End Property

        Friend ReadOnly Property CreateDirDlg() As String
            Get
                Return ResourceManager.GetString("CreateDirDlg", Culture)
            End Get
        End Property

        Friend ReadOnly Property CreateDirPrompt() As String
            Get
                Return ResourceManager.GetString("CreateDirPrompt", Culture)
            End Get
        End Property

        Friend ReadOnly Property DatabaseNotSupported() As String
            Get
                Return ResourceManager.GetString("DatabaseNotSupported", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbConfigBatchesInProgress() As String
            Get
                Return ResourceManager.GetString("DbConfigBatchesInProgress", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbConfigConfirm() As String
            Get
                Return ResourceManager.GetString("DbConfigConfirm", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbConfigDBHasMoved() As String
            Get
                Return ResourceManager.GetString("DbConfigDBHasMoved", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbConfigDBHasMovedNoDatabaseName() As String
            Get
                Return ResourceManager.GetString("DbConfigDBHasMovedNoDatabaseName", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbConfigSuccess() As String
            Get
                Return ResourceManager.GetString("DbConfigSuccess", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbEnterDatabaseName() As String
            Get
                Return ResourceManager.GetString("DbEnterDatabaseName", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbEnterDb2DatabaseName() As String
            Get
                Return ResourceManager.GetString("DbEnterDb2DatabaseName", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbEnterLoginID() As String
            Get
                Return ResourceManager.GetString("DbEnterLoginID", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbEnterServer() As String
            Get
                Return ResourceManager.GetString("DbEnterServer", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbEnterServerName() As String
            Get
                Return ResourceManager.GetString("DbEnterServerName", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbEnterServiceName() As String
            Get
                Return ResourceManager.GetString("DbEnterServiceName", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbError() As String
            Get
                Return ResourceManager.GetString("DbError", Culture)
            End Get
        End Property

        Friend ReadOnly Property DbVersionError() As String
            Get
                Return ResourceManager.GetString("DbVersionError", Culture)
            End Get
        End Property

        Friend ReadOnly Property EnterValidValue() As String
            Get
                Return ResourceManager.GetString("EnterValidValue", Culture)
            End Get
        End Property

        Friend ReadOnly Property ErrCantGetUsers() As String
            Get
                Return ResourceManager.GetString("ErrCantGetUsers", Culture)
            End Get
        End Property

        Friend ReadOnly Property ErrorMessage() As String
            Get
                Return ResourceManager.GetString("ErrorMessage", Culture)
            End Get
        End Property

        Friend ReadOnly Property ErrorOccurred() As String
            Get
                Return ResourceManager.GetString("ErrorOccurred", Culture)
            End Get
        End Property

        Friend ReadOnly Property FreshCaptureInstall() As String
            Get
                Return ResourceManager.GetString("FreshCaptureInstall", Culture)
            End Get
        End Property

        Friend ReadOnly Property FreshOracleInstall() As String
            Get
                Return ResourceManager.GetString("FreshOracleInstall", Culture)
            End Get
        End Property

        Friend ReadOnly Property IbmDb2Move() As String
            Get
                Return ResourceManager.GetString("IbmDb2Move", Culture)
            End Get
        End Property

        Friend ReadOnly Property ImgDlg() As String
            Get
                Return ResourceManager.GetString("ImgDlg", Culture)
            End Get
        End Property

        Friend ReadOnly Property InProgress() As String
            Get
                Return ResourceManager.GetString("InProgress", Culture)
            End Get
        End Property

        Friend ReadOnly Property InProgressBatchesInSql() As String
            Get
                Return ResourceManager.GetString("InProgressBatchesInSql", Culture)
            End Get
        End Property

        Friend ReadOnly Property InvalidIDName() As String
            Get
                Return ResourceManager.GetString("InvalidIDName", Culture)
            End Get
        End Property

        Friend ReadOnly Property InvalidInteger() As String
            Get
                Return ResourceManager.GetString("InvalidInteger", Culture)
            End Get
        End Property

        Friend ReadOnly Property InvalidPath() As String
            Get
                Return ResourceManager.GetString("InvalidPath", Culture)
            End Get
        End Property

        Friend ReadOnly Property InvalidSiteID() As String
            Get
                Return ResourceManager.GetString("InvalidSiteID", Culture)
            End Get
        End Property

        Friend ReadOnly Property InvalidStationID() As String
            Get
                Return ResourceManager.GetString("InvalidStationID", Culture)
            End Get
        End Property

        Friend ReadOnly Property LocalServer() As String
            Get
                Return ResourceManager.GetString("LocalServer", Culture)
            End Get
        End Property

        Friend ReadOnly Property NextExternalBatchIDChanged() As String
            Get
                Return ResourceManager.GetString("NextExternalBatchIDChanged", Culture)
            End Get
        End Property

        Friend ReadOnly Property NextSequenceNumberChanged() As String
            Get
                Return ResourceManager.GetString("NextSequenceNumberChanged", Culture)
            End Get
        End Property

        Friend ReadOnly Property None() As String
            Get
                Return ResourceManager.GetString("None", Culture)
            End Get
        End Property

        Friend ReadOnly Property NotInstalled() As String
            Get
                Return ResourceManager.GetString("NotInstalled", Culture)
            End Get
        End Property

        Friend ReadOnly Property OCRDlg() As String
            Get
                Return ResourceManager.GetString("OCRDlg", Culture)
            End Get
        End Property

        Friend ReadOnly Property OK() As String
            Get
                Return ResourceManager.GetString("OK", Culture)
            End Get
        End Property

        Friend ReadOnly Property OracleMove() As String
            Get
                Return ResourceManager.GetString("OracleMove", Culture)
            End Get
        End Property

        Friend ReadOnly Property Overflow() As String
            Get
                Return ResourceManager.GetString("Overflow", Culture)
            End Get
        End Property

        Friend ReadOnly Property PDFDlg() As String
            Get
                Return ResourceManager.GetString("PDFDlg", Culture)
            End Get
        End Property

        Friend ReadOnly Property Processing() As String
            Get
                Return ResourceManager.GetString("Processing", Culture)
            End Get
        End Property

        Friend ReadOnly Property Ready() As String
            Get
                Return ResourceManager.GetString("Ready", Culture)
            End Get
        End Property

        Friend ReadOnly Property Repair() As String
            Get
                Return ResourceManager.GetString("Repair", Culture)
            End Get
        End Property

        Friend ReadOnly Property Reserved() As String
            Get
                Return ResourceManager.GetString("Reserved", Culture)
            End Get
        End Property

        Friend ReadOnly Property SBDisabled() As String
            Get
                Return ResourceManager.GetString("SBDisabled", Culture)
            End Get
        End Property

        Friend ReadOnly Property SBEnabled() As String
            Get
                Return ResourceManager.GetString("SBEnabled", Culture)
            End Get
        End Property

        Friend ReadOnly Property SBLowLevelErrPrefix() As String
            Get
                Return ResourceManager.GetString("SBLowLevelErrPrefix", Culture)
            End Get
        End Property

        Friend ReadOnly Property SaveChangesDlg() As String
            Get
                Return ResourceManager.GetString("SaveChangesDlg", Culture)
            End Get
        End Property

        Friend ReadOnly Property SaveChangesPrompt() As String
            Get
                Return ResourceManager.GetString("SaveChangesPrompt", Culture)
            End Get
        End Property

        Friend ReadOnly Property SelectDB() As String
            Get
                Return ResourceManager.GetString("SelectDB", Culture)
            End Get
        End Property

        Friend ReadOnly Property SelectDatabase() As String
            Get
                Return ResourceManager.GetString("SelectDatabase", Culture)
            End Get
        End Property

        Friend ReadOnly Property SiteIDChanged() As String
            Get
                Return ResourceManager.GetString("SiteIDChanged", Culture)
            End Get
        End Property

        Friend ReadOnly Property SqlServerMove() As String
            Get
                Return ResourceManager.GetString("SqlServerMove", Culture)
            End Get
        End Property

        Friend ReadOnly Property StandardMove() As String
            Get
                Return ResourceManager.GetString("StandardMove", Culture)
            End Get
        End Property

        Friend ReadOnly Property StationIDInUse() As String
            Get
                Return ResourceManager.GetString("StationIDInUse", Culture)
            End Get
        End Property

        Friend ReadOnly Property StationIdChanged() As String
            Get
                Return ResourceManager.GetString("StationIdChanged", Culture)
            End Get
        End Property

        Friend ReadOnly Property Suspended() As String
            Get
                Return ResourceManager.GetString("Suspended", Culture)
            End Get
        End Property

        Friend ReadOnly Property UniqueDocIDChanged() As String
            Get
                Return ResourceManager.GetString("UniqueDocIDChanged", Culture)
            End Get
        End Property

        Friend ReadOnly Property ValueOutOfRange() As String
            Get
                Return ResourceManager.GetString("ValueOutOfRange", Culture)
            End Get
        End Property
    End Module
End Namespace

' Backs part of the main window of a database utility: the constructor sets up the security
' controls from the installed database and instance settings, and the button handlers change the
' site name and number, rename the station ID and compact the database. Site changes are saved
' through AbsLogin.SiteInfo and then copied into an install.ini file. Station changes replace a
' marker file under the StationId directory and then write two registry settings. Option Compare
' Text makes plain string comparisons in this file, such as the Dir results below, ignore case.
Option Compare Text
Imports System.Runtime.InteropServices
Imports Galtarix.AbsDB
Imports System.Windows.Forms
Imports Constants_Renamed.ErrorFlags
Imports Constants_Renamed.ScriptOptions
Imports Galtarix.DorvolinCollection
Imports Galtarix.IKdoLib
Imports ObroViaConstants = Galtarix.IObroVia.Constants
Imports KMUTL = Galtarix.DatabaseMaintenance.MaintenanceUtilities
Imports Galtarix.ObroVia.Infrastructure
Imports Galtarix.RENLETEC.Forms
Imports Galtarix.RENLETEC.Configuration

Partial Friend Class frmMain
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets handlers in this class bind to these controls with Handles clauses; the
    ''' password group box is enabled in the constructor only on a capture instance.
    ''' </summary>
    Public WithEvents frmStartMgrAndKPSGPasswords As System.Windows.Forms.GroupBox
    Public WithEvents btnStatsDbApply As Button
    Public WithEvents ctlStatsSqlServer As ctlSqlServer
    Public WithEvents optStatsIbmDb2 As RadioButton
    Public WithEvents optStatsOracle As RadioButton
    Public WithEvents optStatsSqlServer As RadioButton
    Public WithEvents ctlStatsIbmDb2 As ctlIbmDb2
    Public WithEvents ctlStatsOracle As ctlOracle

    Public Sub New()
        MyBase.New()
        ' The thread's UI language is set before InitializeComponent, so the resource lookups made
        ' while building the controls use it.
        Galtarix.RENLETEC.Configuration.AscentInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread)
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        '*************************************************************************
        'Replace Product tokens with Ascent Capture scan strings
        '*************************************************************************
        Call DorvolinFormResourceManager.ReplaceProductTokens(Me)
        Call DorvolinFormResourceManager.ReplaceProductTokens(Me.mainMenu)

        'This call is required by the Windows Form Designer.
        'Add any initialization after the InitializeComponent() call

        lstBIE.ListViewItemSorter = New ListViewItemComparer
        Dim ikconfig As Galtarix.IObroVia.IDorvolinConfig = GetIDorvolinConfig()

        ' The linked-user flag is read only when a database is installed; any failure while
        ' reading it is swallowed and leaves the checkbox as the designer set it.
        If ikconfig.IsDatabaseInstalled Then
            Try
                Using dbrtc As New KdoDatabaseRtc
                    dbrtc.Open()
                    Dim rs As KdoRecordset = dbrtc.OpenRecordset("SELECT AllowEditingLinkedUsersOnly FROM KGlobal")
                    ' ComDisposer releases the recordset when the block ends, even if reading the
                    ' field throws.
                    Using cd As New ComDisposer(rs)
                        If Not rs.EOF Then
                            Dim linked_user As Integer = rs.FieldValueLong("AllowEditingLinkedUsersOnly")
                            ' Only a value above zero ticks the box; zero or a negative value
                            ' leaves it unchanged.
                            If linked_user > 0 Then
                                Me.chkLinkedUserOnly.Checked = True
                            End If
                        End If
                    End Using
                End Using
            Catch ex As Exception

            End Try
        Else
            chkLinkedUserOnly.Checked = False
        End If

        frmStartMgrAndKPSGPasswords.Enabled = ikconfig.IsAscentCaptureInstance
        ' AndAlso short-circuits, so IsUSGCBCompliant, which opens a database connection, runs
        ' only on a capture instance.
        chkbUSGCBCompliant.Checked = ikconfig.IsAscentCaptureInstance AndAlso IsUSGCBCompliant()
        ' The flags are reset after the checkboxes are set, so the form opens with Apply disabled
        ' and nothing pending.
        btnSecurityApply.Enabled = False
        m_bNeedSBApply = False
        m_bNeedUSCGBCompiantApply = False

        m_bNeedLinkedUserOnlyApply = False
	End Sub

    Function IsUSGCBCompliant() As Boolean
        Dim bIsUSGCBcompliant As Boolean = False
        Using dbrtc As New KdoDatabaseRtc
            bIsUSGCBcompliant = dbrtc.IsUSGCBCompliant
        End Using
        Return bIsUSGCBcompliant
    End Function

    Public Property IsInstallingDatabase() As Boolean
        Get
            Return m_bIsInstallingDatabase
        End Get
        Set(Value As Boolean)
            m_bIsInstallingDatabase = Value
        End Set
    End Property

    Public ReadOnly Property SupportTab As Boolean
        Get
            Dim bResult As Boolean = False
            ' The pattern is not anchored, so "-SupportTab", "/supporttab" or even "/SupportTabs"
            ' anywhere in the command line turns the property on.
            If System.Text.RegularExpressions.Regex.IsMatch(Command(), "[-/]SupportTab", System.Text.RegularExpressions.RegexOptions.IgnoreCase) Then
                bResult = True
            End If

            Return bResult
		End Get
    End Property

    Public Property IsRemoteSiteInstallation() As Boolean
		Get
			Return m_bIsRemoteSiteInstallation
		End Get
		Set(Value As Boolean)
			m_bIsRemoteSiteInstallation = Value
		End Set
	End Property

	''' <summary>
	''' Opens session 0 just to read the ID; the Finally block closes the catalog and releases the
	''' COM object even when the read throws.
	''' </summary>
	Private Function GetUniqueDocID() As Integer
		Dim BCDb As AbsOpsSession = AbsLogin.OpenOpsSession(0)
		Try
			Return BCDb.UniqueDocID
		Finally
			BCDb.CloseBatchCatDb()
			If Marshal.IsComObject(BCDb) Then Marshal.ReleaseComObject(BCDb)
		End Try
	End Function

	Private Function GetNextExtBatchID() As Integer
		Using BCDb As New BatchCatDbClientRtc
			Return BCDb.RetrieveNextExternalBatchID()
		End Using
	End Function

    ''' <summary>
    ''' Validates the name and number, refuses while batches exist, saves the site info, then
    ''' mirrors it into install.ini.
    ''' </summary>
    Private Sub btnChangeSiteID_Click(eventSender As Object, eventArgs As EventArgs) Handles btnChangeSiteID.Click

        txtSiteName.Text = Trim(txtSiteName.Text)
        If String.IsNullOrEmpty(txtSiteName.Text) Then
            ShowMsgBox(My.Resources.Resources.InvalidIDName, MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        If txtSiteID.TextLength = 0 Then
            ShowMsgBox(My.Resources.Resources.InvalidSiteID, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Dim iSiteID As Short
        ' CShort raises an exception for text that is not a number or lies outside the Short
        ' range, such as "40000", before the range check is reached.
        iSiteID = CShort(txtSiteID.Text)

        ' Accepted numbers are 1 through 9999, so 0 or 10000 is rejected.
        If iSiteID < 1 Or iSiteID > 9999 Then
            ShowMsgBox(My.Resources.Resources.InvalidSiteID, MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        Try
            ' With batches present the change is refused and GetSiteInfo puts the saved values
            ' back into the fields.
            If GetBatchesCount() > 0 Then
                ShowMsgBox(My.Resources.Resources.BatchInProgress, MsgBoxStyle.Exclamation)
                GetSiteInfo()
                Exit Sub
            End If
        Catch ex As COMException When ex.ErrorCode = -2147217446
            ShowMsgBox(String.Format(My.Resources.Resources.BatchCatErr, Err.Number, Err.Description), MsgBoxStyle.Exclamation)
            Exit Sub
        End Try

        Try
            Dim objSiteInfo As AbsSiteInfo = AbsLogin.SiteInfo
            objSiteInfo.SiteName = txtSiteName.Text
            objSiteInfo.SiteID = iSiteID
            objSiteInfo.Update()

            'If installing as Remote Site Station, then also change the site id in the 
            ' install.ini file.
            'First we find the install.ini file.  It would be in Bin under the Capture Directory.  However,
            ' for the admin station, we could have Bin under WrkInst.  For Admin station we use the one
            ' under WrkInst because this ini is the one that will be used with the ksma. Thus, we want
            ' this to contain the current Site GUID.

            'Determine installini's location
            Dim installinifilepath As String

            ' The WrkInst copy takes priority; the Bin copy is written only when the WrkInst file
            ' is absent, and neither is created if missing. CaptureDirectory must end with a
            ' separator for these paths to join.
            installinifilepath = CaptureDirectory & "WrkInst\Install\Bin\install.ini"
            If Dir(installinifilepath) <> "" Then
                WritePrivateProfileString("InstallType", "SiteName", objSiteInfo.SiteName, installinifilepath)
                WritePrivateProfileString("InstallType", "SiteNumber", CStr(objSiteInfo.SiteID), installinifilepath)
                ' The GUID comes from the site info after Update, so the file holds the values
                ' just saved.
                WritePrivateProfileString("InstallType", "SiteGUID", objSiteInfo.SiteGUID, installinifilepath)
            Else
                installinifilepath = CaptureDirectory & "Bin\install.ini"
                If Dir(installinifilepath) <> "" Then
                    WritePrivateProfileString("InstallType", "SiteName", objSiteInfo.SiteName, installinifilepath)
                    WritePrivateProfileString("InstallType", "SiteNumber", CStr(objSiteInfo.SiteID), installinifilepath)
                    WritePrivateProfileString("InstallType", "SiteGUID", objSiteInfo.SiteGUID, installinifilepath)
                End If
            End If

            ShowMsgBox(My.Resources.Resources.SiteIDChanged, MsgBoxStyle.Information)
        Catch ex As Exception
            ShowMsgBox(String.Format(My.Resources.Resources.ErrorOccurred, Err.Number, Err.Description), MsgBoxStyle.Exclamation)
        End Try

    End Sub

    Private Sub btnChangeStationID_Click(eventSender As Object, eventArgs As EventArgs) Handles btnChangeStationID.Click

        txtStationID.Text = Trim(txtStationID.Text)

        ' A hyphen and a space are not in this list, so IDs such as "Scan-01" pass this check.
        Dim strForbiddenChars As String = "$`=\{};',./~!@#^&*()_+|:""<>?%"
        For iIdx As Integer = 0 To strForbiddenChars.Length - 1
            If txtStationID.Text.Contains(strForbiddenChars(iIdx)) Then
                ShowMsgBox(My.Resources.Resources.InvalidStationID, MsgBoxStyle.Exclamation)
                Exit Sub
            End If
        Next

        If Len(txtStationID.Text) < 1 Then
            ShowMsgBox(My.Resources.Resources.InvalidStationID, MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        Dim bChangeDifferentCase As Boolean = False

        Dim strOldStationID As String = GetStationID()
        ' A case-only change such as "SCAN1" to "scan1" is equal under text comparison but not
        ' under binary, so it goes ahead as a rename; an exact match reports success without
        ' changing anything.
        If StrComp(strOldStationID, txtStationID.Text, CompareMethod.Text) = 0 Then
            If StrComp(strOldStationID, txtStationID.Text, CompareMethod.Binary) <> 0 Then
                bChangeDifferentCase = True
            Else
                ShowMsgBox(My.Resources.Resources.StationIdChanged, MsgBoxStyle.Information)
                Exit Sub
            End If
        End If

        ' The parentheses pass a copy of the text, so the ByRef parameter cannot write back into
        ' the text box.
        ChangeStationID(strOldStationID, (txtStationID.Text), bChangeDifferentCase)
        
    End Sub

    ''' <summary>
    ''' strOldStationID is overwritten with the full path of the old marker file, which the caller's
    ''' local variable also receives.
    ''' </summary>
    Private Sub ChangeStationID(ByRef strOldStationID As String, ByRef strNewStationID As String,
                                ByRef bSameNameDifferentCase As Boolean)

        Dim strStationDir As String
        Dim strStationFile As String

        strStationDir = IO.Path.Combine(CaptureDirectory, "StationId")

        'Make sure the StationId directory exists on the file system
        If IO.Directory.Exists(strStationDir) Then
            strStationFile = IO.Path.Combine(strStationDir, strNewStationID)
            'Make sure an existing station can't be renamed to an existing station name
            If IO.File.Exists(strStationFile) And Not bSameNameDifferentCase Then
                ShowMsgBox(My.Resources.Resources.StationIDInUse, MsgBoxStyle.Exclamation)
                Exit Sub
            End If

            strOldStationID = IO.Path.Combine(strStationDir, strOldStationID)

            ' The old file is removed before the new one is created, so in a case-only rename the
            ' marker is recreated with the new spelling.
            If Dir(strOldStationID) <> "" Then Kill(strOldStationID) 'Remove the old station file

            ' Opening a new file for binary write creates it empty; FreeFile supplies a file
            ' number that is not in use.
            Dim f As Integer = FreeFile()
            FileOpen(f, strStationFile, OpenMode.Binary, OpenAccess.Write) 'And create a new one
            FileClose(f)
        End If

        Dim oAscentInfo As New Galtarix.RENLETEC.Configuration.AscentInfo 'Just to reference AscentInfo.StationIDRaw
        'Write the new Station ID to the StationID registry key
        Galtarix.RENLETEC.Configuration.AscentInfo.SetRegistrySetting("StationID", strNewStationID)
        'Write the new Station ID to the SIDCheck registry key
        Galtarix.RENLETEC.Configuration.AscentInfo.SetRegistrySetting("SIDCheck", strNewStationID)

        ShowMsgBox(My.Resources.Resources.StationIdChanged, MsgBoxStyle.Information)
    End Sub

    Function GetStationID() As String
		Return Galtarix.RENLETEC.Configuration.AscentInfo.StationIDRaw
	End Function

    Private Sub btnCompact_Click(eventSender As Object, eventArgs As EventArgs) Handles btnCompact.Click
        ' Runs the compact repair through DoTheWork, then returns focus to the database info list.
        DoTheWork(Constants_Renamed.DatabaseRepairTypes.Compact)
        lstDBInfo.Focus()
    End Sub
End Class

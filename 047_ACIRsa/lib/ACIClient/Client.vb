Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml
Imports Galtarix.RENLETEC.ACLicClnt
Imports Galtarix.RENLETEC.Configuration
Imports Microsoft.Win32

Namespace Galtarix.ACIClient

    ''' <summary>
    ''' The remote site's client of the capture server. The server's address is the URL attribute
    ''' of ACIServer in the configuration (Config\ACConfig.xml); the user and password are asked
    ''' for by ShowCredentialsDialog and kept in the registry (the password protected for the
    ''' user). The site's own batches and batch classes are files below &lt;ServerPath&gt;\ACIClient:
    ''' Outbox holds the batches waiting to be sent (&lt;batch id&gt;.xml), Sent those sent whose
    ''' status is not yet confirmed, Inbox the batches downloaded and BatchClasses the classes.
    ''' The server refuses wrong credentials with 401, which is thrown as InvalidOperationException; a
    ''' server that can't be reached (or that fails a request) as COMException.
    ''' </summary>
    Public Class Client
        Implements IDisposable

        Private Const cm_nServerNotSet As Integer = &H800A132F
        Private Const cm_strCredentialsKey As String = "Software\Galtarix Image Products\Ascent Capture\ACIClient"

        Public Event Status(ByRef strMessage As String)
        Public Event LogUpdated()

        Private m_bLastUnauthorized As Boolean

        Public Property InterruptSynchronization As Boolean

        Public ReadOnly Property IsLastHTTPErrorUnauthorized As Boolean
            Get
                Return m_bLastUnauthorized
            End Get
        End Property

        Private Shared ReadOnly Property Store(strFolder As String) As String
            Get
                Dim strPath = Path.Combine(Path.Combine(AscentInfo.ServerPath, "ACIClient"), strFolder)
                Directory.CreateDirectory(strPath)
                Return strPath
            End Get
        End Property

        Private Shared ReadOnly Property StatusLog As String
            Get
                Dim strPath = Path.Combine(AscentInfo.ServerPath, "Logs")
                Directory.CreateDirectory(strPath)
                Return Path.Combine(strPath, "ACIClient.log")
            End Get
        End Property

        Public Sub SynchronizeStart()
            InterruptSynchronization = False
            m_bLastUnauthorized = False
        End Sub

        ''' <summary>Sends one batch of the outbox. True when the server holds it complete.</summary>
        Public Function SendBatch(lBatchID As Integer, bDialogsVisible As Boolean) As Boolean
            Dim strFile = Path.Combine(Store("Outbox"), lBatchID & ".xml")
            If Not File.Exists(strFile) Then
                If File.Exists(Path.Combine(Store("Sent"), lBatchID & ".xml")) Then Return CheckStatus(lBatchID) = 0
                Throw New ArgumentException(String.Format("Batch {0} is not waiting to be sent.", lBatchID))
            End If
            Notify(String.Format("Sending batch {0}", lBatchID))
            Request("POST", "batches/" & lBatchID, File.ReadAllBytes(strFile))
            File.Copy(strFile, Path.Combine(Store("Sent"), lBatchID & ".xml"), True)
            File.Delete(strFile)
            AddVolume(1)
            LogMessage(0, String.Format("Batch {0} sent.", lBatchID))
            Return CheckStatus(lBatchID) = 0
        End Function

        ''' <summary>Sends the next batch of the outbox; True when none is left.</summary>
        Public Function SendBatches(bDialogsVisible As Boolean) As Boolean
            Dim astrFiles = Directory.GetFiles(Store("Outbox"), "*.xml").OrderBy(Function(s) s).ToArray()
            If astrFiles.Length = 0 OrElse InterruptSynchronization Then Return True
            SendBatch(CInt(Path.GetFileNameWithoutExtension(astrFiles(0))), bDialogsVisible)
            Return astrFiles.Length = 1
        End Function

        ''' <summary>
        ''' The server's status of a sent batch: 0 when it holds the batch, 1 when not (yet). For
        ''' batch 0, the number of sent batches that the server does not hold yet.
        ''' </summary>
        Public Function CheckStatus(lBatchID As Integer) As Integer
            If lBatchID <> 0 Then
                Dim nStatus = CInt(Encoding.UTF8.GetString(Request("GET", "batches/" & lBatchID & "/status", Nothing)))
                If nStatus = 0 Then File.Delete(Path.Combine(Store("Sent"), lBatchID & ".xml"))
                Return nStatus
            End If
            Dim nOpen = 0
            For Each strFile In Directory.GetFiles(Store("Sent"), "*.xml")
                If CheckStatus(CInt(Path.GetFileNameWithoutExtension(strFile))) <> 0 Then nOpen += 1
            Next
            Return nOpen
        End Function

        ''' <summary>Takes the batch classes of the central site that are new or changed at this site; returns their number.</summary>
        Public Function GetClasses() As Integer
            Notify("Getting batch classes")
            Dim nCount = 0
            For Each strName In Lines(Request("GET", "classes", Nothing))
                Dim strFile = Path.Combine(Store("BatchClasses"), strName)
                Dim abClass = Request("GET", "classes/" & Uri.EscapeDataString(strName), Nothing)
                If File.Exists(strFile) AndAlso File.ReadAllBytes(strFile).SequenceEqual(abClass) Then Continue For
                File.WriteAllBytes(strFile, abClass)
                nCount += 1
            Next
            LogMessage(0, String.Format("{0} batch classes received.", nCount))
            Return nCount
        End Function

        ''' <summary>Downloads the next batch that the central site holds for this site; True when none is left.</summary>
        Public Function GetBatches() As Boolean
            Dim astrIds = Lines(Request("GET", "download", Nothing))
            If astrIds.Length = 0 OrElse InterruptSynchronization Then Return True
            Notify(String.Format("Downloading batch {0}", astrIds(0)))
            File.WriteAllBytes(Path.Combine(Store("Inbox"), astrIds(0)), Request("GET", "download/" & astrIds(0), Nothing))
            Request("DELETE", "download/" & astrIds(0), Nothing)
            LogMessage(0, String.Format("Batch {0} received.", Path.GetFileNameWithoutExtension(astrIds(0))))
            Return astrIds.Length = 1
        End Function

        ''' <summary>Reports the volume (batches sent) since the last report to the central site.</summary>
        Public Sub SynchronizeVolume()
            Dim strFile = Path.Combine(Store(""), "Volume.txt")
            Dim nVolume = If(File.Exists(strFile), CInt(File.ReadAllText(strFile)), 0)
            Request("POST", "volume", Encoding.UTF8.GetBytes(nVolume.ToString()))
            File.WriteAllText(strFile, "0")
            LogMessage(0, String.Format("Volume of {0} batches reported.", nVolume))
        End Sub

        Private Sub AddVolume(nBatches As Integer)
            Dim strFile = Path.Combine(Store(""), "Volume.txt")
            File.WriteAllText(strFile, ((If(File.Exists(strFile), CInt(File.ReadAllText(strFile)), 0)) + nBatches).ToString())
        End Sub

        ''' <summary>Takes the central site's administration data when it differs from the site's copy.</summary>
        Public Sub SynchronizeAdminIfNeeded(bLog As Boolean)
            Dim abAdmin = Request("GET", "admin", Nothing)
            Dim strFile = Path.Combine(Store(""), "Admin.xml")
            If File.Exists(strFile) AndAlso File.ReadAllBytes(strFile).SequenceEqual(abAdmin) Then Return
            File.WriteAllBytes(strFile, abAdmin)
            If bLog Then LogMessage(0, "Administration data synchronized.")
        End Sub

        ''' <summary>Points the client at the primary site that the server names, when it names another (none while the server can't be reached).</summary>
        Public Sub ChangeToNewPrimarySite()
            Dim strPrimary As String
            Try
                strPrimary = Encoding.UTF8.GetString(Request("GET", "primary", Nothing)).Trim()
            Catch ex As COMException
                Return
            End Try
            If strPrimary.Length = 0 OrElse String.Equals(strPrimary, ServerUrl(), StringComparison.OrdinalIgnoreCase) Then Return
            Dim oConfig As New Galtarix.ACConfiguration.ACConfig()
            Dim oXml As New XmlDocument()
            oXml.LoadXml(oConfig.Read())
            CType(oXml.DocumentElement.SelectSingleNode("ACIServer"), XmlElement).SetAttribute("URL", strPrimary)
            oConfig.Write(oXml.OuterXml)
            LogMessage(0, "The primary site changed to " & strPrimary)
        End Sub

        ''' <summary>
        ''' The central site's polling settings, kept in PollingSettings.xml; while the server can't be
        ''' reached or refuses the credentials, the last ones kept (else the defaults).
        ''' </summary>
        Public Function GetPollingSettings() As clsPollingSettings
            Dim strFile = Path.Combine(Store(""), "PollingSettings.xml")
            Dim abSettings As Byte()
            Try
                abSettings = Request("GET", "polling", Nothing)
                If Not File.Exists(strFile) OrElse Not File.ReadAllBytes(strFile).SequenceEqual(abSettings) Then File.WriteAllBytes(strFile, abSettings)
            Catch ex As Exception When TypeOf ex Is COMException OrElse TypeOf ex Is InvalidOperationException
                abSettings = If(File.Exists(strFile), File.ReadAllBytes(strFile), Encoding.UTF8.GetBytes("<PollingSettings />"))
            End Try
            Dim oXml As New XmlDocument()
            oXml.LoadXml(Encoding.UTF8.GetString(abSettings))
            Return New clsPollingSettings(oXml.DocumentElement)
        End Function

        ''' <summary>
        ''' Asks for the user and password and tries them on the server: AuthDialogNewCredentialsNeeded
        ''' (the callers ask again) when it refuses them or the user is empty, AuthDialogOK when it takes
        ''' them (the refused call is then made again), AuthDialogCanceledByUser on Cancel,
        ''' AuthDialogError when the server can't be asked.
        ''' </summary>
        Public Function ShowCredentialsDialog(nHwndParent As Integer, strUser As String) As AuthDialogResult
            Dim strPassword As String = Nothing
            Using frm As New CredentialsForm(If(String.IsNullOrEmpty(strUser), Credential(False), strUser))
                If frm.ShowDialog() <> DialogResult.OK Then Return AuthDialogResult.AuthDialogCanceledByUser
                If frm.UserName.Length = 0 Then Return AuthDialogResult.AuthDialogNewCredentialsNeeded
                Using oKey = Registry.CurrentUser.CreateSubKey(cm_strCredentialsKey)
                    oKey.SetValue("User", frm.UserName)
                    oKey.SetValue("Password", Convert.ToBase64String(ProtectedData.Protect(Encoding.UTF8.GetBytes(frm.Password), Nothing, DataProtectionScope.CurrentUser)))
                End Using
            End Using
            Try
                Request("GET", "polling", Nothing)
                Return AuthDialogResult.AuthDialogOK
            Catch ex As InvalidOperationException When m_bLastUnauthorized
                Return AuthDialogResult.AuthDialogNewCredentialsNeeded
            Catch ex As Exception
                LogMessage(0, ex.Message)
                Return AuthDialogResult.AuthDialogError
            End Try
        End Function

        Private Shared Function Credential(bPassword As Boolean) As String
            Using oKey = Registry.CurrentUser.OpenSubKey(cm_strCredentialsKey)
                Dim strValue = If(oKey Is Nothing, "", CStr(oKey.GetValue(If(bPassword, "Password", "User"), "")))
                If Not bPassword OrElse strValue.Length = 0 Then Return strValue
                Return Encoding.UTF8.GetString(ProtectedData.Unprotect(Convert.FromBase64String(strValue), Nothing, DataProtectionScope.CurrentUser))
            End Using
        End Function

        ''' <summary>The last nLen lines of the client's log.</summary>
        Public Function ReadStatus(ByRef nLen As Integer) As String
            If Not File.Exists(StatusLog) Then Return String.Empty
            Dim astrLines = File.ReadAllLines(StatusLog)
            Return String.Join(Environment.NewLine, astrLines.Skip(Math.Max(0, astrLines.Length - nLen)))
        End Function

        Public Sub LogMessage(lNum As Integer, strMsg As String)
            File.AppendAllText(StatusLog, String.Format("{0} {1}{2}{3}", Date.Now, If(lNum = 0, "", lNum & " "), strMsg, Environment.NewLine))
            RaiseEvent LogUpdated()
        End Sub

        Private Sub Notify(strMessage As String)
            RaiseEvent Status(strMessage)
        End Sub

        ''' <summary>Whether the licence server grants the feature.</summary>
        Public Function CheckFeatureLicense(lLicType As Integer) As Boolean
            Using oLicence As New LicClientConnection()
                Try
                    oLicence.InitWithName("ACIClient")
                    Return oLicence.HasLicense(lLicType)
                Catch ex As LicClientException
                    Return False
                End Try
            End Using
        End Function

        Private Shared Function ServerUrl() As String
            Dim oXml As New XmlDocument()
            oXml.LoadXml(New Galtarix.ACConfiguration.ACConfig().Read())
            Dim oServer = CType(oXml.DocumentElement.SelectSingleNode("ACIServer"), XmlElement)
            Return If(oServer Is Nothing, "", oServer.GetAttribute("URL"))
        End Function

        Private Shared Function Lines(abText As Byte()) As String()
            Return Encoding.UTF8.GetString(abText).Split({ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
        End Function

        Private Function Request(strMethod As String, strPath As String, abBody As Byte()) As Byte()
            Dim strUrl = ServerUrl()
            If strUrl.Length = 0 Then Throw New COMException("The capture server is not set.", cm_nServerNotSet)
            Dim oRequest = CType(WebRequest.Create(strUrl.TrimEnd("/"c) & "/" & strPath), HttpWebRequest)
            oRequest.Method = strMethod
            oRequest.Headers(HttpRequestHeader.Authorization) = "Basic " & Convert.ToBase64String(Encoding.UTF8.GetBytes(Credential(False) & ":" & Credential(True)))
            m_bLastUnauthorized = False
            Try
                If abBody IsNot Nothing Then
                    oRequest.ContentLength = abBody.Length
                    Using oStream = oRequest.GetRequestStream()
                        oStream.Write(abBody, 0, abBody.Length)
                    End Using
                End If
                Using oResponse = oRequest.GetResponse(), oStream = oResponse.GetResponseStream(), oBuffer As New MemoryStream()
                    oStream.CopyTo(oBuffer)
                    Return oBuffer.ToArray()
                End Using
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.Unauthorized
                m_bLastUnauthorized = True
                LogMessage(401, "The capture server refused the user's credentials.")
                Throw New InvalidOperationException("The capture server refused the user's credentials.", ex)
            Catch ex As WebException
                Throw New COMException(ex.Message, ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

End Namespace

Imports System.Xml.Linq
Imports Galtarix.RENLETEC.Configuration

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The configuration and the database of the tests, in the server folder of TestServers.
''' </summary>
Friend Module TestEnvironment
    Friend ReadOnly Property ConfigFile As String
        Get
            Return Path.Combine(ServerPath, Galtarix.ObroVia.DorvolinConfig.ConfigFileName)
        End Get
    End Property

    ''' <summary>
    ''' No database configured: the state of a new installation.
    ''' </summary>
    Friend Sub ResetConfig()
        File.Delete(ConfigFile)
    End Sub

    ''' <summary>
    ''' Creates a new database on the stand-in server through the SQL Server control's install, as
    ''' the database tab does, and returns its name.
    ''' </summary>
    Friend Function InstallDatabase() As String
        ResetConfig()
        Dim strName As String = "Capture" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Using oControl As New ctlSqlServer
            FillSqlServer(oControl, strName, True)
            oControl.Install(GetIDorvolinConfig(), False)
        End Using
        Return strName
    End Function

    ''' <summary>
    ''' Names the product's own instance (the second stand-in server) in the configuration.
    ''' </summary>
    Friend Sub AddStandardInstance()
        Dim oXml As XDocument = XDocument.Load(ConfigFile)
        oXml.Root.Element("SqlServer").Add(New XElement("StandardInstance", StandardName))
        oXml.Save(ConfigFile)
        File.SetLastWriteTime(ConfigFile, DateTime.Now.AddSeconds(1))
    End Sub

    Friend Sub FillSqlServer(ByVal oControl As ctlSqlServer, ByVal strDatabase As String, ByVal bCreate As Boolean)
        oControl.cboDBServerName.Text = ServerName
        oControl.txtDBDatabaseName.Text = strDatabase
        oControl.optDBSqlServerAuth.Checked = True
        oControl.txtDBAuthLoginID.Text = User
        oControl.txtDBAuthPassword.Text = Password
        oControl.chkCreateNewDatabase.Checked = bCreate
    End Sub

    ''' <summary>
    ''' Runs a statement on the configured database.
    ''' </summary>
    Friend Sub Execute(ByVal strSql As String)
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Open()
            oDb.Execute(strSql, False)
        End Using
    End Sub

    ''' <summary>
    ''' A value read from the configured database.
    ''' </summary>
    Friend Function QueryValue(ByVal strSql As String) As Object
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Open()
            Return oDb.OpenRecordset(strSql).FieldValue(0)
        End Using
    End Function
End Module

''' <summary>
''' Answers the program's dialogs while a test runs on the form's thread: message boxes (their texts
''' are kept, the answer is the next queued one, else Yes or OK) and, through Handle, any other form.
''' </summary>
Friend NotInheritable Class DialogAnswerer
    Implements IDisposable

    Private ReadOnly m_oTimer As New Timer With {.Interval = 50}
    Friend ReadOnly Messages As New List(Of String)
    Friend ReadOnly Answers As New Queue(Of DialogResult)
    Friend Handle As Action(Of Form)

    Public Sub New()
        AddHandler m_oTimer.Tick, AddressOf OnTick
        m_oTimer.Start()
    End Sub

    Private Sub OnTick(ByVal oSender As Object, ByVal oArgs As EventArgs)
        For Each oForm As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If Not oForm.Visible Then Continue For
            If oForm.GetType().Name = "MessageBoxForm" Then
                Dim strText As String = CStr(oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oForm))
                If oForm.Tag IsNot Nothing Then Continue For
                oForm.Tag = "answered"
                Messages.Add(strText)
                Dim eButtons As MessageBoxButtons = CType(oForm.GetType().GetField("msgbox_buttons", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oForm), MessageBoxButtons)
                If Answers.Count > 0 Then
                    oForm.DialogResult = Answers.Dequeue()
                ElseIf eButtons = MessageBoxButtons.YesNo OrElse eButtons = MessageBoxButtons.YesNoCancel Then
                    oForm.DialogResult = DialogResult.Yes
                Else
                    oForm.DialogResult = DialogResult.OK
                End If
            ElseIf Handle IsNot Nothing Then
                Handle(oForm)
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_oTimer.Dispose()
    End Sub
End Class

' Dialog for picking a user account on this machine or the user's domain. The constructor lists
' the machine name, adds the domain if it differs, and selects one. Each selection change reloads
' the user list through clsSysUtil.GetUsers. OK copies the chosen names into UserName and
' DomainName.
Option Explicit On

Partial Friend Class frmAnonUser

    Private m_strUserName As String
    Private m_strDomainName As String
    ''' <summary>
    ''' Index of the last server whose users loaded; it starts at 0 and is restored when a load
    ''' fails.
    ''' </summary>
    Private m_lLastSelected As Integer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        cboServers.Items.Add(System.Environment.MachineName)
        If System.Environment.UserDomainName <> System.Environment.MachineName Then
            cboServers.Items.Add(System.Environment.UserDomainName)
        End If
        ' Setting the selected index raises cboServers_SelectedIndexChanged, so the user list
        ' loads during construction.
        SelectDomain()

    End Sub

    Private Sub SelectDomain()
        ' FindString matches by prefix and returns -1 on no match; the first entry is then chosen
        ' if one exists.
        cboServers.SelectedIndex = cboServers.FindString(DomainName)
        If cboServers.SelectedIndex = -1 And cboServers.Items.Count > 0 Then
            cboServers.SelectedIndex = 0
        End If
    End Sub

    Private Sub SelectUser()
        lstUsers.SelectedIndex = lstUsers.FindString(UserName)
        If lstUsers.SelectedIndex = -1 And lstUsers.Items.Count > 0 Then
            lstUsers.SelectedIndex = 0
        End If
    End Sub

    Private Sub cboServers_SelectedIndexChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cboServers.SelectedIndexChanged
        Dim colNames As List(Of String)
        Dim strName As String

        Me.Cursor = Cursors.WaitCursor
        Try
            lstUsers.Items.Clear()
            colNames = clsSysUtil.GetUsers(cboServers.Text)
            If colNames.Count = 0 Then
                ShowMsgBox(My.Resources.ErrCantGetUsers, MsgBoxStyle.Critical Or MsgBoxStyle.MsgBoxSetForeground)
                ' The index is restored without updating m_lLastSelected, so the earlier server
                ' stays the fallback.
                cboServers.SelectedIndex = m_lLastSelected
                Exit Sub
            End If

            For Each strName In colNames
                lstUsers.Items.Add(strName)
            Next
            ' The exact item is tried first, then SelectUser falls back to a prefix match or the
            ' first user.
            lstUsers.SelectedItem = m_strUserName
            m_lLastSelected = cboServers.SelectedIndex
            SelectUser()
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles cmdOK.Click
        ' Only OK writes back the fields; otherwise they keep whatever the properties last set.
        m_strUserName = lstUsers.Text
        m_strDomainName = cboServers.Text
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Public Property UserName() As String
        Get
            Return (m_strUserName)
        End Get
        Set(ByVal Value As String)
            m_strUserName = Value
            lstUsers.SelectedItem = m_strUserName
        End Set
    End Property

    Public Property DomainName() As String
        Get
            Return m_strDomainName
        End Get
        Set(ByVal Value As String)
            m_strDomainName = Value
            ' Changing the selection here reloads the user list for the new domain.
            cboServers.SelectedItem = DomainName
        End Set
    End Property
End Class

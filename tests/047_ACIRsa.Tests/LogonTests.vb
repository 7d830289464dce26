Imports System.Collections.ObjectModel
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices

''' <summary>The user logon check of the program's start (desktop mode), against user profiles in the database.</summary>
Public Class LogonTests
    ''' <summary>
    ''' Prepare builds the shared site only on its first call, since it returns at once when the
    ''' capture server is already running, so every test starts with the admin profile and the
    ''' agent's module in place.
    ''' </summary>
    Public Sub New()
        Prepare()
    End Sub

    <Fact>
    Public Sub UserWithoutTheModuleIsRefusedAndAudited()
        Dim nPrompts = 0
        ' This timer runs on the test's own thread and ticks while OnStartup's modal dialogs pump
        ' messages. Each tick answers every visible form with OK and types "bob" into a logon
        ' form. A Tag marks a form as answered, so no form is answered or counted twice.
        Dim oTimer As New Timer With {.Interval = 50}
        AddHandler oTimer.Tick,
            Sub()
                For Each oDialog In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso f.Tag Is Nothing).ToList()
                    oDialog.Tag = "answered"
                    If oDialog.GetType().Name = "LogonForm" Then
                        nPrompts += 1
                        oDialog.Controls.OfType(Of TextBox)().First().Text = "bob"
                    End If
                    oDialog.DialogResult = DialogResult.OK
                Next
            End Sub
        ' Bob is a member of the Operators group, and neither profile has a ProfileRight for
        ' process 15000, which Admin gets in Prepare. Enabling user profiles makes startup ask for
        ' a logon.
        Execute("INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Description, Pwd, IsGroup) VALUES (2, 'bob', 'Bob', '', '', 0)",
                "INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Description, Pwd, IsGroup) VALUES (3, 'Operators', 'Operators', '', '', 1)",
                "INSERT INTO ProfileMember VALUES (2, 3)", "UPDATE KGlobal SET EnableUserProfiles = 1")
        Try
            oTimer.Start()
            ' OnStartup is non-public, so reflection calls it on a new MyApplication with an empty
            ' argument list. A False result means startup did not go on.
            Dim oStartup = GetType(Global.ACIRsa.My.MyApplication).GetMethod("OnStartup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Assert.False(CBool(oStartup.Invoke(New Global.ACIRsa.My.MyApplication(), {New StartupEventArgs(New ReadOnlyCollection(Of String)(New String() {}))})))
        Finally
            oTimer.Dispose()
            ' The shared database is restored even when the call throws: profiles are turned off,
            ' all memberships are removed, and every profile except Admin (key 1) is deleted.
            Execute("UPDATE KGlobal SET EnableUserProfiles = 0", "DELETE FROM ProfileMember", "DELETE FROM UserProfile WHERE ProfilePrimaryKey > 1")
        End Try
        Assert.Equal(3, nPrompts)
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Open()
            ' UserTracking was turned on in Prepare, so the refused logon must leave a row with
            ' ActionKey 2 and Param1 "0".
            Assert.Equal("0", oDb.OpenRecordset("SELECT Param1 FROM StatsAdministrative WHERE ActionKey = 2 AND Param1 = '0'").FieldValueString(0))
        End Using
    End Sub

    ''' <summary>
    ''' Each call opens its own connection and runs the statements in the given order.
    ''' </summary>
    Private Sub Execute(ParamArray astrSql As String())
        Using oDb As New Galtarix.IKdoLib.KdoDatabaseRtc
            oDb.Open()
            For Each strSql In astrSql
                oDb.Execute(strSql, False)
            Next
        End Using
    End Sub
End Class

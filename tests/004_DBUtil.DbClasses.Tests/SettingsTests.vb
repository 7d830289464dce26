Imports Galtarix.ACSBST
Imports Galtarix.IKdoLib
Imports Galtarix.PFCapture
Imports Xunit

''' <summary>
''' The security-boost settings (security tab) and the user logon and rights check (start, report
''' viewer).
''' </summary>
Public Class SettingsTests

    <Fact>
    Public Sub SecurityBoost_SettingsRoundTrip_AndThePasswordNeedsTheSameKey()
        Dim oBoost As New CBst()
        oBoost.Init("<bst-init-key>")
        oBoost.SetBoost(True, "CORP\svc-capture", "s3cret", True)
        oBoost.Cleanup()

        Dim oRead As New CBst()
        oRead.Init("<bst-init-key>")
        Assert.True(oRead.IsBoostEnabled())
        Assert.True(oRead.IsProtectBatchImageFolderEnabled())
        Assert.Equal("CORP\svc-capture", oRead.GBWUI)
        Assert.Equal("s3cret", oRead.GBWUP)
        oRead.SetBoost(False, "svc", "", False)
        Assert.False(oRead.IsBoostEnabled())
        Assert.Equal("", oRead.GBWUP)

        oRead.SetBoost(True, "svc", "other", False)
        Dim oOtherKey As New CBst()
        oOtherKey.Init("another key")
        Assert.Equal("", oOtherKey.GBWUP)
        ' Nothing is read or written before Init.
        Assert.Throws(Of InvalidOperationException)(Function() New CBst().IsBoostEnabled())
        Dim oBst As IBst = New CBstClass()
        Assert.Throws(Of ArgumentException)(Sub() oBst.Init(""))
    End Sub

    <Fact>
    Public Sub ProfileCapture_WithoutProfiles_LetsAnyoneInAsTheAdministrator()
        CreateCaptureDatabase()
        Using oProfiles As New ProfileCapture()
            oProfiles.InitProfileCapture()
            Assert.True(oProfiles.ValidateUser(False, Nothing, Nothing))
            Assert.Equal(1, oProfiles.UserProfileID)
            Assert.True(oProfiles.HasRight(TableType.ttBatchClass, ProfileRight.prAdd.ToString("d")))
        End Using
    End Sub

    <Fact>
    Public Sub ProfileCapture_WithProfiles_ChecksPasswordModuleAndRights()
        CreateCaptureDatabase()
        Using oDb As New KdoDatabase()
            oDb.Open()
            oDb.ExecuteParameters("UPDATE KGlobal SET EnableUserProfiles = 1")
            oDb.ExecuteParameters("UPDATE UserProfile SET Pwd = @p0 WHERE ProfilePrimaryKey = 1", EncodePassword("admin pw"))
            ' Operator: the utility right and the report viewer module only, through the group Operators.
            oDb.ExecuteParameters("INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Pwd, IsGroup) VALUES (2, @p0, @p0, @p1, 0)", "operator", EncodePassword("op pw"))
            oDb.ExecuteParameters("INSERT INTO UserProfile (ProfilePrimaryKey, UserID, Name, Pwd, IsGroup) VALUES (3, @p0, @p0, @p1, 1)", "Operators", "")
            oDb.ExecuteParameters("INSERT INTO ProfileMember (UserProfilePrimaryKey, GroupProfilePrimaryKey) VALUES (2, 3)")
            oDb.ExecuteParameters("INSERT INTO ProfileRight (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey) VALUES (3, 3, 2)")
            oDb.ExecuteParameters("INSERT INTO ProfileRight (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey) VALUES (2, 1, 7)")
        End Using
        ProfileCapture.Logoff()
        Using oProfiles As New ProfileCapture With {.ModuleUniqueID = "reportviewer.exe"}
            oProfiles.InitProfileCapture()
            Assert.False(oProfiles.ValidateUser(False, Nothing, Nothing))
            Assert.Equal(0, oProfiles.UserProfileID)
            Assert.False(oProfiles.ValidateUser(False, "operator", "wrong"))
            Assert.True(oProfiles.ValidateUser(False, "OPERATOR", "op pw"))
            Assert.Equal(2, oProfiles.UserProfileID)
            Assert.True(oProfiles.HasRight(TableType.ttBatchClass, ProfileRight.prOpen.ToString("d")))
            Assert.False(oProfiles.HasRight(TableType.ttBatchClass, ProfileRight.prAdd.ToString("d")))
        End Using
        Using oProfiles As New ProfileCapture With {.ModuleUniqueID = "dbutil.exe"}
            oProfiles.InitProfileCapture()
            ' The operator may not use the database utility; the administrator may, and later checks know him.
            Assert.False(oProfiles.ValidateUser(False, "operator", "op pw"))
            Assert.True(oProfiles.ValidateUser(False, "Admin", "admin pw"))
        End Using
        Using oLater As New ProfileCapture()
            oLater.InitProfileCapture()
            Assert.True(oLater.ValidateUser(True, Nothing, Nothing))
            Assert.Equal(1, oLater.UserProfileID)
            Assert.True(oLater.HasRight(TableType.ttBatchClass, ProfileRight.prAdd.ToString("d")))
        End Using
        ProfileCapture.Logoff()
    End Sub

    ''' <summary>
    ''' A password as the profiles keep it: the character codes of its one-way encryption.
    ''' </summary>
    Private Shared Function EncodePassword(ByVal strPassword As String) As String
        Return String.Join(",", New Galtarix.RENLETEC.AscentEncryption().EncryptStringAscii(strPassword).Select(Function(ch) AscW(ch).ToString()))
    End Function

End Class

Imports System.Xml.Linq

''' <summary>
''' The logon of a database that the program installed, and the configuration's own groups.
''' </summary>
Public Class ProfileAndConfigurationTests

    <Fact>
    Public Sub UsersOfAnInstalledDatabaseLogOnOnceUserProfilesAreOn()
        ' InstallDatabase starts from an empty configuration and a new database, so turning on
        ' user profiles below is the only change from a fresh install.
        InstallDatabase()
        Execute("UPDATE KGlobal SET EnableUserProfiles = 1")
        ' The logon of UserLogin, for the program's module.
        Using oProfile As New Galtarix.PFCapture.ProfileCapture With {.ModuleUniqueID = "dbutil.exe"}
            oProfile.InitProfileCapture()
            Assert.False(oProfile.ValidateUser(False, "Nobody", ""))
            ' An unknown name is refused while Admin with an empty password is accepted, so the
            ' check answers from the installed database's users rather than letting any name
            ' through.
            Assert.True(oProfile.ValidateUser(False, "Admin", ""))
        End Using
        Galtarix.PFCapture.ProfileCapture.Logoff()
    End Sub

    <Fact>
    Public Sub TheConfigurationReadsAndWritesItsOwnGroupsOnly()
        ' The file has a SqlServer group but no Database group, so DataArchitecture reads as empty
        ' instead of failing.
        File.WriteAllText(ConfigFile, "<DorvolinConfig><SqlServer><Server>old</Server><Database>Nested</Database></SqlServer></DorvolinConfig>")
        Assert.Equal("", GetIDorvolinConfig().DataArchitecture)
        GetIDorvolinConfig().SetDbmsSqlServer(ServerName, "Capture1", True, User, Password)
        Dim oRoot As XElement = XDocument.Load(ConfigFile).Root
        ' Choosing SQL Server writes the DBMS into the Database group and the database name into
        ' the SqlServer group, replacing the Nested value of the hand-written file.
        Assert.Equal("SQL-Server", oRoot.Element("Database").Element("DBMS").Value)
        Assert.Equal("Capture1", oRoot.Element("SqlServer").Element("Database").Value)
    End Sub

End Class

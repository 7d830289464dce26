/*
 * Tests UserTable's login checks, rights and module lookups and its catalog refresh against a UPR
 * catalog built as XML text. BatchCat hands that text to UserTable through GetUPRElement, and only
 * when the caller's last update is older than Changed. A test can therefore replace Upr and move
 * Changed forward to stand for a new catalog. Upr builds the catalog for users alice and bob,
 * whose passwords Pwd stores as AscentEncryption output written as comma-separated character
 * codes. Every test builds its own UserTable.
 */
using System;
using System.Linq;
using Galtarix.RENLETEC;
using Galtarix.RENLETEC.Login.LoginCommon;
using Galtarix.RENLETEC.Login.Server.Profiles;
using Galtarix.RENLETEC.Xml;
using Xunit;

namespace Galtarix.Tests
{
    public class UserTableTests
    {
        /// <summary>The batch catalog that the program hands to UserTable: here it serves a UPR XML text.</summary>
        class BatchCat : IBatchCat
        {
            /// <summary>
            /// The catalog text served. Tests replace it to change users or passwords.
            /// </summary>
            public string Upr;
            /// <summary>
            /// A last update at or after this time gets null back, meaning there is no newer
            /// catalog.
            /// </summary>
            public DateTime Changed = new DateTime(2020, 1, 1);

            /// <summary>
            /// dtmCurrent is set only when a catalog is returned. For example, a last update of
            /// 2020-01-01 equals Changed, so null comes back. Once a test adds a day to Changed,
            /// the same call returns the text and sets dtmCurrent to 2020-01-02.
            /// </summary>
            public DataElement GetUPRElement(DateTime dtmLastUpdated, ref DateTime dtmCurrent)
            {
                if (dtmLastUpdated >= Changed) return null;
                dtmCurrent = Changed;
                // Each call parses the current text anew, so a replaced Upr takes effect on the
                // next refresh.
                var oUpr = new DataElement();
                oUpr.SetXmlString(Upr);
                return oUpr;
            }
            public string ChangePassword(string a, string b, string c, string d) => throw new NotSupportedException();
            public bool IsPasswordChangeSupported() => false;
            public int GetUniqueSessionId() => 1;
        }

        /// <summary>
        /// Each encrypted character is written as its numeric code, and the codes are joined by
        /// commas. For example, characters with codes 65 and 66 give "65,66".
        /// </summary>
        static string Pwd(string strPassword) =>
            string.Join(",", new AscentEncryption().EncryptStringAscii(strPassword).Select(c => ((int)c).ToString()));

        // alice (profile 10) has the Scan module and batch classes 5 (published), 6 (deleted), 7 (never published);
        // bob (11) has no module of his own but is a member of group 20, which has Verify.
        static string Upr(string strEnabled = "1", string strAlicePwd = "secret") =>
            "<UPR><KGlobal EnableUserProfiles=\"" + strEnabled + "\"/>" +
            "<RightTableTypes><RightTableType Table_Name=\"Process\" RightTableType=\"1\"/>" +
            "<RightTableType Table_Name=\"BatchDefID\" RightTableType=\"2\"/>" +
            "<RightTableType Table_Name=\"Rights\" RightTableType=\"3\"/></RightTableTypes>" +
            "<Processes><Process ProcessID=\"1\" UniqueID=\"Scan.exe\"/><Process ProcessID=\"2\" UniqueID=\"Verify.exe\"/></Processes>" +
            "<Relationships>" +
            "<Relationship ProfilePrimaryKey=\"10\" RightTablePrimaryKey=\"1\" RightTableType=\"1\"/>" +
            "<Relationship ProfilePrimaryKey=\"10\" RightTablePrimaryKey=\"5\" RightTableType=\"2\"/>" +
            "<Relationship ProfilePrimaryKey=\"10\" RightTablePrimaryKey=\"6\" RightTableType=\"2\"/>" +
            "<Relationship ProfilePrimaryKey=\"10\" RightTablePrimaryKey=\"7\" RightTableType=\"2\"/>" +
            "<Relationship ProfilePrimaryKey=\"10\" RightTablePrimaryKey=\"4\" RightTableType=\"3\"/>" +
            "<Relationship ProfilePrimaryKey=\"20\" RightTablePrimaryKey=\"2\" RightTableType=\"1\"/>" +
            "</Relationships>" +
            "<BatchClassIDs><BatchClassID BatchDefID=\"5\" LastPublished=\"2020-01-01 00:00:00\"/>" +
            "<BatchClassID BatchDefID=\"6\" LastPublished=\"2020-01-01 00:00:00\" Deleted=\"1\"/>" +
            "<BatchClassID BatchDefID=\"7\"/></BatchClassIDs>" +
            "<Users><User UserID=\"alice\" Name=\"Alice\" Description=\"Operator\" Pwd=\"" + Pwd(strAlicePwd) + "\" ProfilePrimaryKey=\"10\"/>" +
            "<User UserID=\"bob\" Name=\"Bob\" Pwd=\"" + Pwd("pw") + "\" ProfilePrimaryKey=\"11\"/></Users>" +
            "<MemberUsers><MemberUser UserProfilePrimaryKey=\"11\" GroupProfilePrimaryKey=\"20\"/></MemberUsers></UPR>";

        [Fact]
        public void ValidLoginGetsItsProfileInfo()
        {
            var oTable = new UserTable(new BatchCat { Upr = Upr() });
            // The user ID and module name are given in other letter cases. The test expects both
            // to match anyway and UserID to come back as stored, "alice".
            IUserProfileInfo oInfo = oTable.ValidateLogin("ALICE", "secret", "scan.EXE");
            Assert.Equal("alice", oInfo.UserID);
            Assert.Equal("Alice", oInfo.UserName);
            Assert.Equal("Operator", oInfo.UserDescription);
            // Rights are profile 10's relationships of RightTableType 3, and the only one is 4.
            Assert.Equal(new[] { 4 }, oInfo.GetRights());
            // Class 7 is accepted although it was never published. Class 8 has no relationship to
            // the profile at all.
            Assert.True(oInfo.ValidateBatchClass(7));
            Assert.False(oInfo.ValidateBatchClass(8));
        }

        [Fact]
        public void WrongPasswordOrUnknownUserIsAnInvalidLogin()
        {
            var oTable = new UserTable(new BatchCat { Upr = Upr() });
            // The password check is case-sensitive, so "Secret" fails with error 211.
            var oExc = Assert.Throws<InvalidLoginException>(() => oTable.ValidateLogin("alice", "Secret", "Scan.exe"));
            Assert.Equal(211, (int)oExc.Error);
            Assert.False(string.IsNullOrEmpty(oExc.Message));
            // An unknown user raises the same exception type as a wrong password.
            Assert.Throws<InvalidLoginException>(() => oTable.ValidateLogin("carol", "secret", "Scan.exe"));
        }

        [Fact]
        public void UserWithoutTheModuleHasNoAccess()
        {
            var oTable = new UserTable(new BatchCat { Upr = Upr() });
            // alice's only module relationship is process 1, Scan.exe. Verify.exe is process 2,
            // which only profile 20 has.
            var oExc = Assert.Throws<NoAccessException>(() => oTable.ValidateLogin("alice", "secret", "Verify.exe"));
            Assert.Equal(214, (int)oExc.Error);
        }

        [Fact]
        public void GroupMembershipGrantsTheGroupsModules()
        {
            var oTable = new UserTable(new BatchCat { Upr = Upr() });
            // bob's profile 11 has no relationships of its own. MemberUsers puts 11 in group 20,
            // whose process 2 is Verify.exe, so that is his only module.
            Assert.Equal(new[] { "Verify.exe" }, oTable.ValidateLogin("bob", "pw", "Verify.exe").GetModules());
            Assert.Throws<NoAccessException>(() => oTable.ValidateLogin("bob", "pw", "Scan.exe"));
        }

        [Fact]
        public void BatchClassesLeaveOutDeletedAndUnpublishedUnlessAsked()
        {
            // Profile info is fetched by user ID alone, with no password check.
            var oInfo = new UserTable(new BatchCat { Upr = Upr() }).GetProfileInfoForUser("alice");
            // By default 6 (Deleted="1") and 7 (no LastPublished) are left out, leaving 5.
            Assert.Equal(new[] { 5 }, oInfo.GetBatchClasses().Keys.Cast<int>());
            // With both flags false all three classes come back. Their key order is not fixed, so
            // they are sorted before comparing.
            Assert.Equal(new[] { 5, 6, 7 }, oInfo.GetBatchClasses(false, false).Keys.Cast<int>().OrderBy(n => n));
        }

        [Fact]
        public void DisabledProfilesLetNobodyIn()
        {
            // EnableUserProfiles="0" turns profiles off, and then even correct credentials give
            // InvalidLoginException.
            var oTable = new UserTable(new BatchCat { Upr = Upr("0") });
            Assert.False(oTable.IsProfilesFeatureEnabled());
            Assert.Throws<InvalidLoginException>(() => oTable.ValidateLogin("alice", "secret", "Scan.exe"));
        }

        [Fact]
        public void ANewCatalogIsPickedUpByProfilesAlreadyHandedOut()
        {
            var oCat = new BatchCat { Upr = Upr() };
            var oTable = new UserTable(oCat);
            IUserProfileInfo oInfo = oTable.ValidateLogin("alice", "secret", "Scan.exe");

            // Replacing the text alone is not enough: Changed must also move past the table's last
            // update, or GetUPRElement keeps returning null.
            oCat.Upr = Upr(strAlicePwd: "changed");
            oCat.Changed = oCat.Changed.AddDays(1);
            // The info handed out before the change checks against the new catalog rather than the
            // password it was created with.
            Assert.False(oInfo.ValidatePassword("secret"));
            Assert.True(oInfo.ValidatePassword("changed"));
            Assert.Equal(oCat.Changed, oTable.GetLastUpdate());
        }

        [Fact]
        public void CatalogWithoutRelationshipsIsAParserError()
        {
            // "Relationships>" matches both the opening and the closing tag, so the XML stays
            // well-formed but has no Relationships element. The inner Relationship elements stay
            // put under Links.
            var oCat = new BatchCat { Upr = Upr().Replace("Relationships>", "Links>") };
            var oExc = Assert.Throws<ServerXmlException>(() => new UserTable(oCat).ValidateLogin("alice", "secret", "Scan.exe"));
            Assert.Equal(115, (int)oExc.Error);
            Assert.Contains("Relationships", oExc.Message);
        }
    }
}

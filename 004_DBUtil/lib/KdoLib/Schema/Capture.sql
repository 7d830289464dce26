-- The capture system database in its plainest working form: the KGlobal settings, the site, the
-- modules (processes), the batch classes with their document classes and release setups, the batch
-- catalog and the user profiles, at schema level 0 (CapturePatch1.sql adds level 1).
-- KdoDatabaseRtc.Create and InitializeExistingDatabase install it with the patches up to the
-- current level; batches are separated by GO lines.
CREATE TABLE KGlobal (KGlobalID INT NOT NULL PRIMARY KEY, ServicePack INT NOT NULL DEFAULT 0, EnableUserProfiles INT NOT NULL DEFAULT 0, AllowEditingLinkedUsersOnly INT NOT NULL DEFAULT 0, UserTracking INT NOT NULL DEFAULT 0, NextExternalBatchID INT NOT NULL DEFAULT 1, NextSequenceNumber INT NOT NULL DEFAULT 1, UniqueDocID INT NOT NULL DEFAULT 1)
GO
CREATE TABLE SiteInfo (SiteInfoID INT NOT NULL PRIMARY KEY, SiteID INT NOT NULL, SiteName NVARCHAR(255) NOT NULL, SiteGUID NVARCHAR(38) NOT NULL)
GO
CREATE TABLE Process (ProcessID INT NOT NULL PRIMARY KEY, Name NVARCHAR(255) NOT NULL, UniqueID NVARCHAR(255) NOT NULL)
GO
CREATE TABLE BatchDef (BatchDefID INT NOT NULL PRIMARY KEY, Name NVARCHAR(255) NOT NULL, Deleted INT NOT NULL DEFAULT 0, LastPublished NVARCHAR(30) NULL)
GO
CREATE TABLE DocumentDef (DocumentDefID INT NOT NULL PRIMARY KEY, BatchDefID INT NOT NULL, Name NVARCHAR(255) NOT NULL)
GO
CREATE TABLE ReleaseSetup (ReleaseSetupID INT NOT NULL PRIMARY KEY, DocumentDefID INT NOT NULL, ConnectString NVARCHAR(1024) NULL, ReleaseDir NVARCHAR(260) NULL, TextFileDir NVARCHAR(260) NULL, PDFDir NVARCHAR(260) NULL)
GO
CREATE TABLE BatchCatalog (ExternalBatchID INT NOT NULL PRIMARY KEY, BatchName NVARCHAR(255) NOT NULL, BatchDefID INT NOT NULL, ClassName NVARCHAR(255) NOT NULL, ProcessID INT NOT NULL, State INT NOT NULL, RelVersion INT NOT NULL DEFAULT 0, LockedBy NVARCHAR(255) NULL)
GO
CREATE TABLE UserProfile (ProfilePrimaryKey INT NOT NULL PRIMARY KEY, UserID NVARCHAR(255) NOT NULL, Name NVARCHAR(255) NULL, Description NVARCHAR(255) NULL, Pwd NVARCHAR(1024) NULL, IsGroup INT NOT NULL DEFAULT 0)
GO
CREATE TABLE ProfileRight (ProfilePrimaryKey INT NOT NULL, RightTableType INT NOT NULL, RightTablePrimaryKey INT NOT NULL, PRIMARY KEY (ProfilePrimaryKey, RightTableType, RightTablePrimaryKey))
GO
CREATE TABLE ProfileMember (UserProfilePrimaryKey INT NOT NULL, GroupProfilePrimaryKey INT NOT NULL, PRIMARY KEY (UserProfilePrimaryKey, GroupProfilePrimaryKey))
GO

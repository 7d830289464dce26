-- The statistics tables and the procedure that deletes them all, at schema level 0 in their plainest
-- working form (StatsPatch1.sql adds level 1). They
-- live in the system database unless the statistics are moved to a separate one
-- (KdoStatsMoveTransaction); batches are separated by GO lines.
CREATE TABLE StatsModuleLaunch (ModuleLaunchID NVARCHAR(38) NOT NULL PRIMARY KEY, ModuleName NVARCHAR(255) NULL, StationID NVARCHAR(255) NULL, UserID NVARCHAR(255) NULL, StartDateTime DATETIME NOT NULL, EndDateTime DATETIME NULL)
GO
CREATE TABLE StatsBatch (ExternalBatchID INT NOT NULL PRIMARY KEY, BatchName NVARCHAR(255) NULL, BatchClassName NVARCHAR(255) NULL, CreationDateTime DATETIME NOT NULL)
GO
CREATE TABLE StatsBatchModule (BatchModuleID NVARCHAR(38) NOT NULL PRIMARY KEY, ExternalBatchID INT NOT NULL, ModuleLaunchID NVARCHAR(38) NULL, StartDateTime DATETIME NOT NULL, EndDateTime DATETIME NULL, PagesScanned INT NOT NULL DEFAULT 0)
GO
CREATE TABLE StatsFormType (FormTypeEntryID NVARCHAR(38) NOT NULL PRIMARY KEY, BatchModuleID NVARCHAR(38) NOT NULL, FormTypeName NVARCHAR(255) NULL, Documents INT NOT NULL DEFAULT 0, Pages INT NOT NULL DEFAULT 0, EntryDateTime DATETIME NOT NULL)
GO
CREATE TABLE StatsAdministrative (AdministrativeID NVARCHAR(38) NOT NULL PRIMARY KEY, ActionKey INT NOT NULL, ActionDateTime DATETIME NOT NULL, ModuleName NVARCHAR(255) NULL, ModuleUniqueID NVARCHAR(255) NULL, UserID NVARCHAR(255) NULL, UserName NVARCHAR(255) NULL, WindowsUserID NVARCHAR(255) NULL, WindowsUserName NVARCHAR(255) NULL, StationID NVARCHAR(255) NULL, MachineName NVARCHAR(255) NULL, MachineAddress NVARCHAR(64) NULL, SiteID INT NULL, SiteName NVARCHAR(255) NULL, Param1 NVARCHAR(255) NULL, Param2 NVARCHAR(255) NULL, Param3 NVARCHAR(255) NULL, Param4 NVARCHAR(255) NULL)
GO
CREATE PROCEDURE procDeleteAllStats AS
BEGIN
  DELETE FROM StatsFormType
  DELETE FROM StatsBatchModule
  DELETE FROM StatsBatch
  DELETE FROM StatsModuleLaunch
  DELETE FROM StatsAdministrative
END
GO

-- Schema level 1 of the statistics: the procedures that count and delete the statistics up to a
-- date, in their plainest working form (StatsUnPatch1.sql takes them back out); batches are
-- separated by GO lines.
CREATE PROCEDURE procCountStatsRecords @ThruDate DATETIME AS
SELECT (SELECT COUNT(*) FROM StatsBatchModule WHERE StartDateTime <= @ThruDate) + (SELECT COUNT(*) FROM StatsBatch WHERE CreationDateTime <= @ThruDate) + (SELECT COUNT(*) FROM StatsModuleLaunch WHERE StartDateTime <= @ThruDate) + (SELECT COUNT(*) FROM StatsFormType WHERE EntryDateTime <= @ThruDate) + (SELECT COUNT(*) FROM StatsAdministrative WHERE ActionDateTime <= @ThruDate)
GO
CREATE PROCEDURE procDeleteStatsBatchModule @ThruDate DATETIME, @RowDelete INT, @DeletedRows INT OUTPUT AS
BEGIN
  DELETE FROM StatsBatchModule WHERE BatchModuleID IN (SELECT TOP (@RowDelete) BatchModuleID FROM StatsBatchModule WHERE StartDateTime <= @ThruDate AND BatchModuleID NOT IN (SELECT BatchModuleID FROM StatsFormType))
  SET @DeletedRows = @@ROWCOUNT
END
GO
CREATE PROCEDURE procDeleteStatsBatchModule2 @ThruDate DATETIME, @RowDelete INT, @DeletedRows INT OUTPUT AS
BEGIN
  DELETE FROM StatsBatchModule WHERE BatchModuleID IN (SELECT TOP (@RowDelete) BatchModuleID FROM StatsBatchModule WHERE StartDateTime <= @ThruDate)
  SET @DeletedRows = @@ROWCOUNT
END
GO
CREATE PROCEDURE procDeleteStatsBatch @ThruDate DATETIME, @RowDelete INT, @DeletedRows INT OUTPUT AS
BEGIN
  DELETE FROM StatsBatch WHERE ExternalBatchID IN (SELECT TOP (@RowDelete) ExternalBatchID FROM StatsBatch WHERE CreationDateTime <= @ThruDate)
  SET @DeletedRows = @@ROWCOUNT
END
GO
CREATE PROCEDURE procDeleteStatsModuleLaunch @ThruDate DATETIME, @RowDelete INT, @DeletedRows INT OUTPUT AS
BEGIN
  DELETE FROM StatsModuleLaunch WHERE ModuleLaunchID IN (SELECT TOP (@RowDelete) ModuleLaunchID FROM StatsModuleLaunch WHERE StartDateTime <= @ThruDate)
  SET @DeletedRows = @@ROWCOUNT
END
GO
CREATE PROCEDURE procDeleteStatsFormType @ThruDate DATETIME, @RowDelete INT, @DeletedRows INT OUTPUT AS
BEGIN
  DELETE FROM StatsFormType WHERE FormTypeEntryID IN (SELECT TOP (@RowDelete) FormTypeEntryID FROM StatsFormType WHERE EntryDateTime <= @ThruDate)
  SET @DeletedRows = @@ROWCOUNT
END
GO
CREATE PROCEDURE procDeleteStatsAdministrative @ThruDate DATETIME, @RowDelete INT, @DeletedRows INT OUTPUT AS
BEGIN
  DELETE FROM StatsAdministrative WHERE AdministrativeID IN (SELECT TOP (@RowDelete) AdministrativeID FROM StatsAdministrative WHERE ActionDateTime <= @ThruDate)
  SET @DeletedRows = @@ROWCOUNT
END
GO
-- The reporting engine's records (part 050): each batch that a module creates or opens, its
-- documents, pages and fields when it closes, and the edits and administration actions.
CREATE TABLE StatsReportingBatch (BatchSessionID NVARCHAR(38) NOT NULL PRIMARY KEY, BatchID NVARCHAR(38) NULL, ModuleLaunchID NVARCHAR(38) NOT NULL, BatchName NVARCHAR(255) NULL, BatchClassName NVARCHAR(255) NULL, BatchClassDescription NVARCHAR(255) NULL, Description NVARCHAR(255) NULL, Priority INT NOT NULL DEFAULT 0, SessionType NVARCHAR(255) NULL, Created INT NOT NULL DEFAULT 0, StartDateTime DATETIME NOT NULL, EndDateTime DATETIME NULL, State NVARCHAR(32) NULL)
GO
CREATE TABLE StatsReportingDocument (BatchSessionID NVARCHAR(38) NOT NULL, DocumentID NVARCHAR(255) NOT NULL, DocumentClassName NVARCHAR(255) NULL, FormTypeName NVARCHAR(255) NULL, Confidence INT NOT NULL DEFAULT 0, IsConfident INT NOT NULL DEFAULT 0, IsCompleted INT NOT NULL DEFAULT 0)
GO
CREATE TABLE StatsReportingPage (BatchSessionID NVARCHAR(38) NOT NULL, PageID NVARCHAR(255) NOT NULL, DocumentID NVARCHAR(255) NULL)
GO
CREATE TABLE StatsReportingField (BatchSessionID NVARCHAR(38) NOT NULL, DocumentID NVARCHAR(255) NULL, Name NVARCHAR(255) NULL, Value NVARCHAR(1024) NULL, RowID INT NULL, KeyStrokes INT NULL, IsValid INT NULL, Confidence INT NULL, ConfidentChars INT NULL)
GO
CREATE TABLE StatsReportingEvent (EventID NVARCHAR(38) NOT NULL PRIMARY KEY, ModuleLaunchID NVARCHAR(38) NOT NULL, BatchSessionID NVARCHAR(38) NULL, EventDateTime DATETIME NOT NULL, EventName NVARCHAR(64) NOT NULL, Param1 NVARCHAR(1024) NULL, Param2 NVARCHAR(1024) NULL, Param3 NVARCHAR(1024) NULL)
GO

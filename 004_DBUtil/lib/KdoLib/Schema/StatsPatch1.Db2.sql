-- StatsPatch1.sql in DB2's form: the count comes back as the procedure's result set.
CREATE PROCEDURE procCountStatsRecords (IN ThruDate TIMESTAMP)
LANGUAGE SQL
DYNAMIC RESULT SETS 1
BEGIN
  DECLARE Result CURSOR WITH RETURN FOR SELECT (SELECT COUNT(*) FROM StatsBatchModule WHERE StartDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsBatch WHERE CreationDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsModuleLaunch WHERE StartDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsFormType WHERE EntryDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsAdministrative WHERE ActionDateTime <= ThruDate) FROM SYSIBM.SYSDUMMY1;
  OPEN Result;
END
GO
CREATE PROCEDURE procDeleteStatsBatchModule (IN ThruDate TIMESTAMP, IN RowDelete INTEGER, OUT DeletedRows INTEGER)
LANGUAGE SQL
BEGIN
  DELETE FROM StatsBatchModule WHERE BatchModuleID IN (SELECT BatchModuleID FROM StatsBatchModule WHERE StartDateTime <= ThruDate AND BatchModuleID NOT IN (SELECT BatchModuleID FROM StatsFormType) FETCH FIRST RowDelete ROWS ONLY);
  GET DIAGNOSTICS DeletedRows = ROW_COUNT;
END
GO
CREATE PROCEDURE procDeleteStatsBatchModule2 (IN ThruDate TIMESTAMP, IN RowDelete INTEGER, OUT DeletedRows INTEGER)
LANGUAGE SQL
BEGIN
  DELETE FROM StatsBatchModule WHERE BatchModuleID IN (SELECT BatchModuleID FROM StatsBatchModule WHERE StartDateTime <= ThruDate FETCH FIRST RowDelete ROWS ONLY);
  GET DIAGNOSTICS DeletedRows = ROW_COUNT;
END
GO
CREATE PROCEDURE procDeleteStatsBatch (IN ThruDate TIMESTAMP, IN RowDelete INTEGER, OUT DeletedRows INTEGER)
LANGUAGE SQL
BEGIN
  DELETE FROM StatsBatch WHERE ExternalBatchID IN (SELECT ExternalBatchID FROM StatsBatch WHERE CreationDateTime <= ThruDate FETCH FIRST RowDelete ROWS ONLY);
  GET DIAGNOSTICS DeletedRows = ROW_COUNT;
END
GO
CREATE PROCEDURE procDeleteStatsModuleLaunch (IN ThruDate TIMESTAMP, IN RowDelete INTEGER, OUT DeletedRows INTEGER)
LANGUAGE SQL
BEGIN
  DELETE FROM StatsModuleLaunch WHERE ModuleLaunchID IN (SELECT ModuleLaunchID FROM StatsModuleLaunch WHERE StartDateTime <= ThruDate FETCH FIRST RowDelete ROWS ONLY);
  GET DIAGNOSTICS DeletedRows = ROW_COUNT;
END
GO
CREATE PROCEDURE procDeleteStatsFormType (IN ThruDate TIMESTAMP, IN RowDelete INTEGER, OUT DeletedRows INTEGER)
LANGUAGE SQL
BEGIN
  DELETE FROM StatsFormType WHERE FormTypeEntryID IN (SELECT FormTypeEntryID FROM StatsFormType WHERE EntryDateTime <= ThruDate FETCH FIRST RowDelete ROWS ONLY);
  GET DIAGNOSTICS DeletedRows = ROW_COUNT;
END
GO
CREATE PROCEDURE procDeleteStatsAdministrative (IN ThruDate TIMESTAMP, IN RowDelete INTEGER, OUT DeletedRows INTEGER)
LANGUAGE SQL
BEGIN
  DELETE FROM StatsAdministrative WHERE AdministrativeID IN (SELECT AdministrativeID FROM StatsAdministrative WHERE ActionDateTime <= ThruDate FETCH FIRST RowDelete ROWS ONLY);
  GET DIAGNOSTICS DeletedRows = ROW_COUNT;
END
GO
-- The reporting engine's records of StatsPatch1.sql.
CREATE TABLE StatsReportingBatch (BatchSessionID VARCHAR(38) NOT NULL PRIMARY KEY, BatchID VARCHAR(38), ModuleLaunchID VARCHAR(38) NOT NULL, BatchName VARCHAR(255), BatchClassName VARCHAR(255), BatchClassDescription VARCHAR(255), Description VARCHAR(255), Priority INTEGER DEFAULT 0 NOT NULL, SessionType VARCHAR(255), Created INTEGER DEFAULT 0 NOT NULL, StartDateTime TIMESTAMP NOT NULL, EndDateTime TIMESTAMP, State VARCHAR(32))
GO
CREATE TABLE StatsReportingDocument (BatchSessionID VARCHAR(38) NOT NULL, DocumentID VARCHAR(255) NOT NULL, DocumentClassName VARCHAR(255), FormTypeName VARCHAR(255), Confidence INTEGER DEFAULT 0 NOT NULL, IsConfident INTEGER DEFAULT 0 NOT NULL, IsCompleted INTEGER DEFAULT 0 NOT NULL)
GO
CREATE TABLE StatsReportingPage (BatchSessionID VARCHAR(38) NOT NULL, PageID VARCHAR(255) NOT NULL, DocumentID VARCHAR(255))
GO
CREATE TABLE StatsReportingField (BatchSessionID VARCHAR(38) NOT NULL, DocumentID VARCHAR(255), Name VARCHAR(255), Value VARCHAR(1024), RowID INTEGER, KeyStrokes INTEGER, IsValid INTEGER, Confidence INTEGER, ConfidentChars INTEGER)
GO
CREATE TABLE StatsReportingEvent (EventID VARCHAR(38) NOT NULL PRIMARY KEY, ModuleLaunchID VARCHAR(38) NOT NULL, BatchSessionID VARCHAR(38), EventDateTime TIMESTAMP NOT NULL, EventName VARCHAR(64) NOT NULL, Param1 VARCHAR(1024), Param2 VARCHAR(1024), Param3 VARCHAR(1024))
GO

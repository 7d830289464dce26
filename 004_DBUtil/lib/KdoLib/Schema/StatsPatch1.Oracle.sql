-- StatsPatch1.sql in Oracle's form: the count comes back through a cursor.
CREATE OR REPLACE PROCEDURE procCountStatsRecords (ThruDate IN TIMESTAMP, Result OUT SYS_REFCURSOR) AS
BEGIN
  OPEN Result FOR SELECT (SELECT COUNT(*) FROM StatsBatchModule WHERE StartDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsBatch WHERE CreationDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsModuleLaunch WHERE StartDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsFormType WHERE EntryDateTime <= ThruDate) + (SELECT COUNT(*) FROM StatsAdministrative WHERE ActionDateTime <= ThruDate) FROM DUAL;
END;
GO
CREATE OR REPLACE PROCEDURE procDeleteStatsBatchModule (ThruDate IN TIMESTAMP, RowDelete IN NUMBER, DeletedRows OUT NUMBER) AS
BEGIN
  DELETE FROM StatsBatchModule WHERE BatchModuleID IN (SELECT BatchModuleID FROM StatsBatchModule WHERE StartDateTime <= ThruDate AND BatchModuleID NOT IN (SELECT BatchModuleID FROM StatsFormType) AND ROWNUM <= RowDelete);
  DeletedRows := SQL%ROWCOUNT;
END;
GO
CREATE OR REPLACE PROCEDURE procDeleteStatsBatchModule2 (ThruDate IN TIMESTAMP, RowDelete IN NUMBER, DeletedRows OUT NUMBER) AS
BEGIN
  DELETE FROM StatsBatchModule WHERE BatchModuleID IN (SELECT BatchModuleID FROM StatsBatchModule WHERE StartDateTime <= ThruDate AND ROWNUM <= RowDelete);
  DeletedRows := SQL%ROWCOUNT;
END;
GO
CREATE OR REPLACE PROCEDURE procDeleteStatsBatch (ThruDate IN TIMESTAMP, RowDelete IN NUMBER, DeletedRows OUT NUMBER) AS
BEGIN
  DELETE FROM StatsBatch WHERE ExternalBatchID IN (SELECT ExternalBatchID FROM StatsBatch WHERE CreationDateTime <= ThruDate AND ROWNUM <= RowDelete);
  DeletedRows := SQL%ROWCOUNT;
END;
GO
CREATE OR REPLACE PROCEDURE procDeleteStatsModuleLaunch (ThruDate IN TIMESTAMP, RowDelete IN NUMBER, DeletedRows OUT NUMBER) AS
BEGIN
  DELETE FROM StatsModuleLaunch WHERE ModuleLaunchID IN (SELECT ModuleLaunchID FROM StatsModuleLaunch WHERE StartDateTime <= ThruDate AND ROWNUM <= RowDelete);
  DeletedRows := SQL%ROWCOUNT;
END;
GO
CREATE OR REPLACE PROCEDURE procDeleteStatsFormType (ThruDate IN TIMESTAMP, RowDelete IN NUMBER, DeletedRows OUT NUMBER) AS
BEGIN
  DELETE FROM StatsFormType WHERE FormTypeEntryID IN (SELECT FormTypeEntryID FROM StatsFormType WHERE EntryDateTime <= ThruDate AND ROWNUM <= RowDelete);
  DeletedRows := SQL%ROWCOUNT;
END;
GO
CREATE OR REPLACE PROCEDURE procDeleteStatsAdministrative (ThruDate IN TIMESTAMP, RowDelete IN NUMBER, DeletedRows OUT NUMBER) AS
BEGIN
  DELETE FROM StatsAdministrative WHERE AdministrativeID IN (SELECT AdministrativeID FROM StatsAdministrative WHERE ActionDateTime <= ThruDate AND ROWNUM <= RowDelete);
  DeletedRows := SQL%ROWCOUNT;
END;
GO
-- The reporting engine's records of StatsPatch1.sql.
CREATE TABLE StatsReportingBatch (BatchSessionID NVARCHAR2(38) NOT NULL PRIMARY KEY, BatchID NVARCHAR2(38) NULL, ModuleLaunchID NVARCHAR2(38) NOT NULL, BatchName NVARCHAR2(255) NULL, BatchClassName NVARCHAR2(255) NULL, BatchClassDescription NVARCHAR2(255) NULL, Description NVARCHAR2(255) NULL, Priority NUMBER(10) DEFAULT 0 NOT NULL, SessionType NVARCHAR2(255) NULL, Created NUMBER(10) DEFAULT 0 NOT NULL, StartDateTime TIMESTAMP NOT NULL, EndDateTime TIMESTAMP NULL, State NVARCHAR2(32) NULL)
GO
CREATE TABLE StatsReportingDocument (BatchSessionID NVARCHAR2(38) NOT NULL, DocumentID NVARCHAR2(255) NOT NULL, DocumentClassName NVARCHAR2(255) NULL, FormTypeName NVARCHAR2(255) NULL, Confidence NUMBER(10) DEFAULT 0 NOT NULL, IsConfident NUMBER(10) DEFAULT 0 NOT NULL, IsCompleted NUMBER(10) DEFAULT 0 NOT NULL)
GO
CREATE TABLE StatsReportingPage (BatchSessionID NVARCHAR2(38) NOT NULL, PageID NVARCHAR2(255) NOT NULL, DocumentID NVARCHAR2(255) NULL)
GO
CREATE TABLE StatsReportingField (BatchSessionID NVARCHAR2(38) NOT NULL, DocumentID NVARCHAR2(255) NULL, Name NVARCHAR2(255) NULL, Value NVARCHAR2(1024) NULL, RowID NUMBER(10) NULL, KeyStrokes NUMBER(10) NULL, IsValid NUMBER(10) NULL, Confidence NUMBER(10) NULL, ConfidentChars NUMBER(10) NULL)
GO
CREATE TABLE StatsReportingEvent (EventID NVARCHAR2(38) NOT NULL PRIMARY KEY, ModuleLaunchID NVARCHAR2(38) NOT NULL, BatchSessionID NVARCHAR2(38) NULL, EventDateTime TIMESTAMP NOT NULL, EventName NVARCHAR2(64) NOT NULL, Param1 NVARCHAR2(1024) NULL, Param2 NVARCHAR2(1024) NULL, Param3 NVARCHAR2(1024) NULL)
GO

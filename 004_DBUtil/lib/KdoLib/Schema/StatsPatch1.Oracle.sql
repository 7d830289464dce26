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

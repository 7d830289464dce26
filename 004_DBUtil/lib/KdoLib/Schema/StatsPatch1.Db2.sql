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

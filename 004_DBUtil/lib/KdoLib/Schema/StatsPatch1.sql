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

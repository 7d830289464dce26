-- Takes the statistics back from schema level 1 to level 0 (see StatsPatch1.sql).
DROP PROCEDURE procCountStatsRecords
GO
DROP PROCEDURE procDeleteStatsBatchModule
GO
DROP PROCEDURE procDeleteStatsBatchModule2
GO
DROP PROCEDURE procDeleteStatsBatch
GO
DROP PROCEDURE procDeleteStatsModuleLaunch
GO
DROP PROCEDURE procDeleteStatsFormType
GO
DROP PROCEDURE procDeleteStatsAdministrative
GO
DROP TABLE StatsReportingBatch
GO
DROP TABLE StatsReportingDocument
GO
DROP TABLE StatsReportingPage
GO
DROP TABLE StatsReportingField
GO
DROP TABLE StatsReportingEvent
GO

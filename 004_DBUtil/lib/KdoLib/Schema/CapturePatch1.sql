-- Schema level 1 of the capture system database: the USGCB password compliance flag
-- (KGlobal.USGCBCompliant); the level is recorded in KGlobal.ServicePack.
ALTER TABLE KGlobal ADD USGCBCompliant INT NULL
GO
UPDATE KGlobal SET USGCBCompliant = 0, ServicePack = 1
GO

-- CapturePatch1.sql in DB2's form.
ALTER TABLE KGlobal ADD COLUMN USGCBCompliant INTEGER
GO
UPDATE KGlobal SET USGCBCompliant = 0, ServicePack = 1
GO

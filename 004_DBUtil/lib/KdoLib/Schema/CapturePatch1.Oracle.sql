-- CapturePatch1.sql in Oracle's form.
ALTER TABLE KGlobal ADD USGCBCompliant NUMBER(10) NULL
GO
UPDATE KGlobal SET USGCBCompliant = 0, ServicePack = 1
GO

-- Takes the capture system database back from schema level 1 to level 0 (see CapturePatch1.sql).
ALTER TABLE KGlobal DROP COLUMN USGCBCompliant
GO
UPDATE KGlobal SET ServicePack = 0
GO

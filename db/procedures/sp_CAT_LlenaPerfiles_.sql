-- sp_CAT_LlenaPerfiles_ @CLAVE_PERFIL (CLS_GENERAL.LlenaPerfiles, NC630011): the menu's options as a tree (ID, its parent IDPADRE00, 0 at
-- the top) with the profile's permission of each (0 where the profile has none).
SELECT m.Id AS ID, IFNULL(m.ParentId, 0) AS IDPADRE00, m.Name AS opcion00, IFNULL(d.permiso, 0) AS permiso
FROM dbMENU m LEFT JOIN dbPERFILES_DET d ON d.CLAVE_PERFIL = @CLAVE_PERFIL AND d.ID = m.Id ORDER BY m.Id;

-- sp_CLS_DECLARACION_GetCatalogoRenglonesDEM_ (CLS_GENERAL.GetCatalogoRenglonesDEM, NC510011): the lines of the declaration (renglon, descripcion)
-- a concept may add to, after line 0 of a concept that adds to none.
SELECT 0 AS renglon, 'NINGUNO' AS descripcion
UNION ALL SELECT renglon, descripcion FROM dbDEMRENGLON;

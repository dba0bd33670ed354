-- sp_CLS_CATALOGOS_GetCatalogoModoOperacion_ (CLS_CATALOGOS.GetCatalogoModoOperacion, NC410012): the ways a company operates (CLAVE, DESCRIPCION),
-- the values of the parameter Modo_Operacion.
SELECT CLAVE, DESCRIPCION FROM dbMODOOPERACION ORDER BY CLAVE;

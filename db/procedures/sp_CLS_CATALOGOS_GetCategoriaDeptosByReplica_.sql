-- sp_CLS_CATALOGOS_GetCategoriaDeptosByReplica_ (CLS_CATALOGOS.GetCategoriaDeptosByReplica): the department categories.
SELECT CLAVE_CAT, DESCRIPCION FROM dbCATEGORIADEPTO ORDER BY CLAVE_CAT;

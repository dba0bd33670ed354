-- sp_CLS_CATALOGOS_GetCategoriaDeptosByReplica_ (CLS_CATALOGOS.GetCategoriaDeptosByReplica): the department categories.
SELECT CLAVE_CAT, DESCRIPCION FROM dbCATCATEGORIADEP ORDER BY CLAVE_CAT;

-- sp_CLS_CATALOGOS_GetCatalogoSecuelasIncapacidad_ (CLS_CATALOGOS.GetCatalogoSecuelasIncapacidad): the sequels of an incapacity by branch.
SELECT CLAVE_RAMA, CLAVE_SECUELA, descripcion FROM dbSECUELASINCAP ORDER BY CLAVE_RAMA, CLAVE_SECUELA;

-- sp_CLS_CATALOGOS_GetCatalogoRamaImss_ (CLS_CATALOGOS.GetCatalogoRamaImss): the IMSS insurance branches.
SELECT CLAVE_RAMA, descripcion FROM dbRAMASIMSS ORDER BY CLAVE_RAMA;

-- sp_CLS_CATALOGOS_GetCatalogoTipoAusentismosEmpresa_ @CLAVE_EMPRESA (CLS_CATALOGOS.GetCatalogoTipoAusentismosEmpresa): the company's absence types.
SELECT clave AS CLAVE_AUSENTISMO, descripcion FROM dbTIPOSAUSENTISMO WHERE CLAVE_COMPANIA = @CLAVE_EMPRESA ORDER BY clave;

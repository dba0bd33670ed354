-- sp_CLS_CATALOGOS_GetCatalogoRecibos_ @CLAVE (CLS_CATALOGOS.GetCatalogoRecibos): the receipt formats, all of them with '*'; the contract
-- documents that dbENC23 also holds (under contratos/, sp_GRL_CatalogoContratos_) are no receipts.
SELECT cve40, txt29, txt30, INFORMACION FROM dbENC23 WHERE (@CLAVE = '*' OR cve40 = @CLAVE) AND COALESCE(txt30, '') NOT LIKE 'contratos/%' ORDER BY cve40;

-- sp_GRL_CatalogoContratosByEmpresa_ @CVEEMP (CLS_CONTRATOS.GetCatalogoDeContratosByEmpresa): the contract documents of the company, or for all.
SELECT cve40 AS CLAVE_CONTRATO, txt29 AS descripcion, txt30 AS archivo FROM dbENC23 WHERE txt30 LIKE 'contratos/%' AND (CLAVE_EMPRESA = @CVEEMP OR APLICA = 1) ORDER BY cve40;

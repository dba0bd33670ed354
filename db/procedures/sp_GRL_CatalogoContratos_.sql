-- sp_GRL_CatalogoContratos_ (CLS_CONTRATOS.GetCatalogoDeContratos): the contract documents.
SELECT cve40 AS CLAVE_CONTRATO, txt29 AS descripcion, txt30 AS archivo FROM dbENC23 WHERE txt30 LIKE 'contratos/%' ORDER BY cve40;

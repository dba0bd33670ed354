-- sp_GRL_CatalogoContratos_ (CLS_CONTRATOS.GetCatalogoDeContratos): the contract documents (their type's category EVENTUAL or PLANTA).
SELECT cve40 AS CLAVE_CONTRATO, txt29 AS descripcion, txt30 AS archivo FROM dbENC23 WHERE EXISTS (SELECT 1 FROM dbTIPOSCONTRATOS T WHERE T.CLAVE = cve40 AND T.CLAVE_COMPANIA = dbENC23.CLAVE_EMPRESA AND T.categoria IN (0, 1)) ORDER BY cve40;

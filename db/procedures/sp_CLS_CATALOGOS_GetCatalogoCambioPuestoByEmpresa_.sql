-- sp_CLS_CATALOGOS_GetCatalogoCambioPuestoByEmpresa_ @CLAVE_EMPRESA ('' every company) (CLS_CATALOGOS.GetCatalogoCambioPuestoByEmpresa, NC100010): the
-- change reasons (dbENC105, NC670010) a change of position may give.
SELECT cve154 AS CLAVE_CAUSA, descripcion FROM dbENC105 WHERE @CLAVE_EMPRESA IN ('', cve_empresa) ORDER BY cve154;

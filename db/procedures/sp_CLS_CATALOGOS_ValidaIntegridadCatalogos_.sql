-- sp_CLS_CATALOGOS_ValidaIntegridadCatalogos_ @Operacion, @linea, @CveEmpresa, @CveCentroCosto… (CLS_CATALOGOS.ValidaIntegridadCatalogos):
-- Operacion 'I' starts a review afresh; any other checks the sheet row @linea (the company must exist, but for the groups, companies and
-- employer registrations, CG, CE and CRP, that name none; a department's cost center, Operacion 'CDE', must be one of the company's), keeps
-- what is wrong and returns it.
DELETE FROM IMPORTAR_ERRORES WHERE @Operacion = 'I';
INSERT INTO IMPORTAR_ERRORES (LINEA, ERROR) SELECT @linea, 'Linea ' || @linea || ': la empresa ' || @CveEmpresa || ' no existe'
WHERE @Operacion NOT IN ('I', 'CG', 'CE', 'CRP') AND NOT EXISTS (SELECT 1 FROM dbENC102 WHERE cve153 = @CveEmpresa);
INSERT INTO IMPORTAR_ERRORES (LINEA, ERROR) SELECT @linea, 'Linea ' || @linea || ': el centro de costos ' || @CveCentroCosto || ' no existe'
WHERE @Operacion = 'CDE' AND IFNULL(@CveCentroCosto, '') <> '' AND NOT EXISTS (SELECT 1 FROM dbENC1 WHERE cve1 = @CveCentroCosto AND CLAVE_EMPRESA = @CveEmpresa);
SELECT ERROR FROM IMPORTAR_ERRORES WHERE LINEA = @linea AND @Operacion <> 'I';

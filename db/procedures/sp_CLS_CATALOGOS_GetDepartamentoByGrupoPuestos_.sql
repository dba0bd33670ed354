-- sp_CLS_CATALOGOS_GetDepartamentoByGrupoPuestos_ @CLAVE_EMPRESA (CLS_CATALOGOS.GetDepartamentoByGrupoPuestos): the company's departments.
SELECT cve3 AS CLAVE_DEPTO, txt2 AS DESCRIPCION FROM dbENC2 WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA ORDER BY cve3;

-- sp_CLS_CATALOGOS_ExportaCatDeptos_ @CveEmpresaOri, @CveEmpresaDes (CLS_CATALOGOS.ExportaCatDeptos): copies the departments of
-- the origin company that the destination lacks, and returns the destination's departments.
INSERT INTO dbENC2 (NUM_DOC, cve3, txt2, CLAVE_EMPRESA, cve4, CVE_CATEGORIA)
SELECT (SELECT IFNULL(MAX(NUM_DOC), 0) FROM dbENC2) + ROW_NUMBER() OVER (ORDER BY O.cve3), O.cve3, O.txt2, @CveEmpresaDes, O.cve4, O.CVE_CATEGORIA
FROM dbENC2 O WHERE O.CLAVE_EMPRESA = @CveEmpresaOri AND NOT EXISTS (SELECT 1 FROM dbENC2 D WHERE D.CLAVE_EMPRESA = @CveEmpresaDes AND D.cve3 = O.cve3);
SELECT CLAVE_EMPRESA AS cve_empresa, cve3 AS cve_depto, txt2 AS nombre, cve4 AS cve_centro FROM dbENC2 WHERE CLAVE_EMPRESA = @CveEmpresaDes ORDER BY cve3;

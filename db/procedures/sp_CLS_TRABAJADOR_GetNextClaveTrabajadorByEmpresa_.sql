-- sp_CLS_TRABAJADOR_GetNextClaveTrabajadorByEmpresa_ @CLAVE_EMPRESA (CLS_TRABAJADOR.GetNextClaveTrabajadorByEmpresa, NC100010): the key after the
-- company's highest numeric worker key (CLAVE).
SELECT CAST(COALESCE(MAX(CAST(cve107 AS INTEGER)), 0) + 1 AS TEXT) AS CLAVE FROM dbENC77 WHERE cve340 = @CLAVE_EMPRESA;

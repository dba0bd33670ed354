-- sp_CLS_TRABAJADOR_GetTrabajadoresTodosPorEmpresa_ @LOGIN, @CLAVE_EMPRESA (CLS_TRABAJADOR.GetTrabajadoresTodosPorEmpresa):
-- the company's workers, active or not.
SELECT cve107 AS CLAVE_TRABAJADOR, txt91 || ' ' || txt92 || ' ' || txt93 AS nombre_completo, cve343 AS activo
FROM dbENC77 WHERE cve340 = @CLAVE_EMPRESA ORDER BY cve107;

-- sp_CLS_TRABAJADOR_GetTrabajadoresActivosPorEmpresa_ @LOGIN, @CLAVE_EMPRESA (CLS_TRABAJADOR.GetTrabajadoresActivosPorEmpresa): the company's active workers.
SELECT cve107 AS CLAVE_TRABAJADOR, txt91 || ' ' || txt92 || ' ' || txt93 AS nombre_completo FROM dbENC77 WHERE cve340 = @CLAVE_EMPRESA AND cve343 = 'SI' ORDER BY cve107;

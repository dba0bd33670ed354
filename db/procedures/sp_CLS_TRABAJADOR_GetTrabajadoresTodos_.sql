-- sp_CLS_TRABAJADOR_GetTrabajadoresTodos_ @ACTIVOS (CLS_TRABAJADOR.GetTrabajadoresTodos, GetTrabajadoresActivos): all workers, or
-- the active ones when @ACTIVOS is 1.
SELECT cve107 AS CLAVE_TRABAJADOR, txt91 || ' ' || txt92 || ' ' || txt93 AS nombre_completo, cve340 AS clave_compania, cve343 AS activo
FROM dbENC77 WHERE @ACTIVOS = 0 OR cve343 = 'SI' ORDER BY cve107;

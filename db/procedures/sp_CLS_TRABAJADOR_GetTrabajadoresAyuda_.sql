-- sp_CLS_TRABAJADOR_GetTrabajadoresAyuda_ @LOGIN, @CLAVE_EMPRESA (CLS_TRABAJADOR.GetTrabajadoresAyuda): the company's workers for the
-- screens' lookups, by key or by name.
SELECT cve107 AS CLAVE_TRABAJADOR, txt91 || ' ' || txt92 || ' ' || txt93 AS nombre_completo, txt93 AS nombre, txt91 AS paterno, txt92 AS materno, cve343 AS activo
FROM dbENC77 WHERE cve340 = @CLAVE_EMPRESA ORDER BY cve107;

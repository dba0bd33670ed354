-- sp_CLS_TRABAJADOR_GetTrabajadorContEmpresaPfl_ @CLAVE_EMPRESA, @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetTrabajadorContEmpresaPfl): the company's
-- worker with the key, for the contracts.
SELECT cve107 AS CLAVE_TRABAJADOR, txt91 || ' ' || txt92 || ' ' || txt93 AS nombre_completo, cve343 AS activo FROM dbENC77
WHERE cve340 = @CLAVE_EMPRESA AND cve107 = @CLAVE_TRABAJADOR;

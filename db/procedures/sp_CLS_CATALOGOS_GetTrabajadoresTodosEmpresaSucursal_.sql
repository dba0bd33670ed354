-- sp_CLS_CATALOGOS_GetTrabajadoresTodosEmpresaSucursal_ @CLAVE_EMPRESA, @CLAVE_SUCURSAL, @ESTADO (CLS_CATALOGOS.GetTrabajadoresTodosEmpresaSucursalByGrupo*):
-- the branch's workers, active (SI), not (NO) or all (TODOS).
SELECT cve107 AS CLAVE_TRABAJADOR, txt91 || ' ' || txt92 || ' ' || txt93 AS nombre_completo, cve343 AS vigente
FROM dbENC77 WHERE cve340 = @CLAVE_EMPRESA AND cve111 = @CLAVE_SUCURSAL AND (@ESTADO = 'TODOS' OR cve343 = @ESTADO) ORDER BY cve107;

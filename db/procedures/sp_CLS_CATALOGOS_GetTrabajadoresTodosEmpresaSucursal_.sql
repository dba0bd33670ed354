-- sp_CLS_CATALOGOS_GetTrabajadoresTodosEmpresaSucursal_ @CLAVE_EMPRESA, @CLAVE_SUCURSAL, @ESTADO (CLS_CATALOGOS.GetTrabajadoresTodosEmpresaSucursalByGrupo*):
-- the branch's workers (a company or branch '*': all of them), active (SI or ACTIVOS), not (NO or INACTIVOS) or all (TODOS; the stand-in keeps no requisitions, REQUISICION is NO),
-- with what CTRL_TRABAJADORES's grid, filters, help and totals read.
SELECT NUM_DOC AS ID, cve107 AS CLAVE_TRABAJADOR, txt91 || ' ' || txt92 || ' ' || txt93 AS nombre_completo, cve343 AS vigente,
  fha90 AS fecha_ingreso, (SELECT MAX(B.FECHA_BAJA) FROM dbBAJAS B WHERE B.CLAVE_TRABAJADOR = cve107 AND B.CLAVE_EMPRESA = cve340) AS fecha_baja,
  cve329 AS tipo_factor, 'NO' AS REQUISICION, txt93 AS nombre, txt91 AS paterno, txt92 AS materno, COUNT(*) OVER () AS tot_emp,
  SUM(cve343 = 'SI') OVER () AS tot_activos, SUM(cve343 = 'NO') OVER () AS tot_inactivos, 0 AS tot_requisicion, cve340 AS CLAVE_COMPANIA
FROM dbENC77 WHERE @CLAVE_EMPRESA IN ('*', cve340) AND @CLAVE_SUCURSAL IN ('*', cve111)
  AND (@ESTADO IN ('TODOS', 'REQUISICION') OR cve343 = CASE @ESTADO WHEN 'ACTIVOS' THEN 'SI' WHEN 'INACTIVOS' THEN 'NO' ELSE @ESTADO END) ORDER BY cve107;

-- sp_CLS_TRABAJADOR_GetDatosBasicos_ @CLAVE_TRABAJADOR (CLS_TRABAJADOR.LoadKardexBasico): the worker's names, dates, places, status,
-- photo and integration factor; his cost center, his department's (dbENC2.cve4).
SELECT txt91 AS paterno, txt92 AS materno, txt93 AS nombre, fha90 AS fecha_ingreso, fha569 AS fecha_alta, cve340 AS clave_compania,
  cve111 AS clave_sucursal, cve109 AS clave_depto, cve110 AS clave_puesto, cve343 AS activo, FOTO AS foto,
  cve329 AS tipo_factor, num316 AS factor_integracion,
  (SELECT D.cve4 FROM dbENC2 D WHERE D.CLAVE_EMPRESA = dbENC77.cve340 AND D.cve3 = dbENC77.cve109) AS clave_centro
FROM dbENC77 WHERE cve107 = @CLAVE_TRABAJADOR;

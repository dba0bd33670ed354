-- sp_CLS_STAFFING_GetStaffing_ @CLAVE_EMPRESA (CLS_STAFFING.GetStaffing, GetStaffing2): the staffing of the company, of every
-- company when NULL, with the position's name.
SELECT S.ID, S.clave_empresa, S.CLAVE_SUCURSAL, S.CLAVE_DEPTO, S.CLAVE_PUESTO, (SELECT P.txt6 FROM dbENC5 P WHERE P.cve10 = S.CLAVE_PUESTO
    AND (S.clave_empresa IS NULL OR P.CLAVE_EMPRESA = S.clave_empresa) LIMIT 1) AS nombre_puesto,
  S.porc0, S.porc5, S.porc10, S.porc15, S.porc20, S.porc25, S.porc30, S.porc35, S.porc40, S.porc45, S.porc50, S.porc55, S.porc60, S.porc65, S.porc70,
  S.porc75, S.porc80, S.porc85, S.porc90, S.porc95, S.porc100
FROM dbSTAFFING S WHERE @CLAVE_EMPRESA IS NULL OR S.clave_empresa = @CLAVE_EMPRESA ORDER BY S.CLAVE_SUCURSAL, S.CLAVE_DEPTO, S.CLAVE_PUESTO;

-- sp_CLS_STAFFING_UpdateRegistro_ @CLAVE_EMPRESA, @CLAVE_SUCURSAL, @CLAVE_DEPTO, @CLAVE_PUESTO, @PORC0 … @PORC100 (CLS_STAFFING.UpdateRegistro):
-- the position's figures in the branch, department and company (no company: the branch's).
UPDATE dbSTAFFING SET porc0 = @PORC0, porc5 = @PORC5, porc10 = @PORC10, porc15 = @PORC15, porc20 = @PORC20, porc25 = @PORC25, porc30 = @PORC30, porc35 = @PORC35,
  porc40 = @PORC40, porc45 = @PORC45, porc50 = @PORC50, porc55 = @PORC55, porc60 = @PORC60, porc65 = @PORC65, porc70 = @PORC70, porc75 = @PORC75, porc80 = @PORC80,
  porc85 = @PORC85, porc90 = @PORC90, porc95 = @PORC95, porc100 = @PORC100
WHERE CLAVE_SUCURSAL = @CLAVE_SUCURSAL AND CLAVE_DEPTO = @CLAVE_DEPTO AND CLAVE_PUESTO = @CLAVE_PUESTO AND COALESCE(clave_empresa, '') = COALESCE(@CLAVE_EMPRESA, (SELECT MIN(cve349) FROM dbENC7 WHERE cve16 = @CLAVE_SUCURSAL), '');

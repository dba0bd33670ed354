-- sp_CAT_ActualizaBancos_ (CLS_GENERAL.ActualizaBancos, NC700011): keeps the bank the payroll is paid through, added when new; @CVESAT the SAT's bank
-- it stands for (clave_banco, which sp_CAT_GetBancos_ names), else the bank's own key.
INSERT INTO dbBANCOS (clave) SELECT @CLAVE WHERE NOT EXISTS (SELECT 1 FROM dbBANCOS WHERE clave = @CLAVE);
UPDATE dbBANCOS SET nombre = @NOMBRE, clave_banco = CASE WHEN IFNULL(@CVESAT, '') = '' THEN @CVEBANCO ELSE @CVESAT END, clave_sucursal = @CVESUCURSAL,
  clave_gestora = @CVEGESTORA, numero_contrato = @NUMCONTRATO, numero_cliente = @NUMCLIENTE, cuenta_cargo = @CTACARGO, clave_prod_vales = @CVEPRODVALES,
  clave_prod_nomina = @CVEPRODNOMINA, sucursal_kit = @SUCURSALKIT
WHERE clave = @CLAVE;

-- sp_CAT_ActualizaBancos_ (CLS_GENERAL.ActualizaBancos, NC700011): keeps the bank the payroll is paid through, added when new; @CVESAT the SAT's bank
-- it stands for.
INSERT INTO dbCAT_BANCOS (clave) SELECT @CLAVE WHERE NOT EXISTS (SELECT 1 FROM dbCAT_BANCOS WHERE clave = @CLAVE);
UPDATE dbCAT_BANCOS SET nombre = @NOMBRE, clave_banco = @CVEBANCO, CLAVE_SAT = @CVESAT, clave_sucursal = @CVESUCURSAL,
  clave_gestora = @CVEGESTORA, numero_contrato = @NUMCONTRATO, numero_cliente = @NUMCLIENTE, cuenta_cargo = @CTACARGO, clave_prod_vales = @CVEPRODVALES,
  clave_prod_nomina = @CVEPRODNOMINA, sucursal_kit = @SUCURSALKIT
WHERE clave = @CLAVE;

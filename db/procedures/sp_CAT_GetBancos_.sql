-- sp_CAT_GetBancos_ @CLAVE (CLS_GENERAL.GetCatBancos): the banks the payroll is paid through, with the SAT's name of each, or one.
SELECT B.id, B.clave, B.nombre, IFNULL(B.clave_banco, '') AS clave_banco, S.DESCRIPCION AS DESCRIPCION_SAT, B.CLAVE_SAT, IFNULL(B.clave_gestora, '') AS clave_gestora,
  IFNULL(B.clave_prod_nomina, '') AS clave_prod_nomina, IFNULL(B.clave_prod_vales, '') AS clave_prod_vales, IFNULL(B.clave_sucursal, '') AS clave_sucursal,
  IFNULL(B.cuenta_cargo, '') AS cuenta_cargo, IFNULL(B.numero_cliente, '') AS numero_cliente, IFNULL(B.numero_contrato, '') AS numero_contrato,
  IFNULL(B.sucursal_kit, '') AS sucursal_kit
FROM dbCAT_BANCOS B LEFT JOIN dbCAT_BANCOS_SAT S ON S.CLAVE = B.CLAVE_SAT WHERE @CLAVE = '' OR B.clave = @CLAVE ORDER BY B.clave;

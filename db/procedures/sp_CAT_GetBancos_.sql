-- sp_CAT_GetBancos_ @CLAVE (CLS_GENERAL.GetCatBancos): the banks the payroll is paid through, with the SAT's name of each, or one.
SELECT B.id, B.clave, B.nombre, B.clave_banco, S.DESCRIPCION AS DESCRIPCION_SAT, B.clave_gestora, B.clave_prod_nomina, B.clave_prod_vales,
  B.clave_sucursal, B.cuenta_cargo, B.numero_cliente, B.numero_contrato, B.sucursal_kit
FROM dbBANCOS B LEFT JOIN dbCAT_BANCOS_SAT S ON S.CLAVE = B.clave_banco WHERE @CLAVE = '' OR B.clave = @CLAVE ORDER BY B.clave;

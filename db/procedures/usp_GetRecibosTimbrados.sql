-- The stamped receipts of a company's payroll period (CLS_ReciboDAL.GetRecibosTimbrados through the report GetRecibosTimbrados);
-- those of another @Tipo than payroll (N), the settlements, dated between the two dates as well: @ORIGEN 'TIMBRADOS' gives those
-- in force, 'CANCELADAS' the cancelled ones. An empty @Sucursal takes every branch.
SELECT EMPRESA, SUCURSAL, TIPONOMINA, PERIODO, EMPLEADO, UUID, SUBTOTAL, FECHA, FECHATIMBRADO, FECHACANCELADO
FROM RECIBOSTIMBRADOS
WHERE EMPRESA = @Empresa AND (@Sucursal = '' OR SUCURSAL = @Sucursal) AND TIPONOMINA = @TipoNomina AND PERIODO = @Periodo
  AND (@Tipo = 'N' OR substr(FECHA, 1, 10) BETWEEN @FechaInicio AND @FechaFinal)
  AND ((@ORIGEN = 'CANCELADAS' AND FECHACANCELADO IS NOT NULL) OR (@ORIGEN <> 'CANCELADAS' AND FECHACANCELADO IS NULL))
ORDER BY EMPLEADO;

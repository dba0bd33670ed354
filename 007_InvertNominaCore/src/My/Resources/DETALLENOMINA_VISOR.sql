-- The deductions of concept @CLAVE of company @RFC in year @ANIO, per worker and month.
SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, MONTH(C.FechaPago) AS Mes, D.TipoDeduccion, D.Clave, D.Concepto, SUM(D.Importe) AS Importe
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
INNER JOIN DeduccionesNomina_INV D ON D.IdComplementoNomina = C.NUM_DOC
WHERE R.EmisorRFC = @RFC AND YEAR(C.FechaPago) = @ANIO AND D.TipoDeduccion = @CLAVE AND R.Cancelado = 0
GROUP BY C.NumEmpleado, R.ReceptorRFC, R.Nombre, MONTH(C.FechaPago), D.TipoDeduccion, D.Clave, D.Concepto

-- Payroll receipts of company @RFC paid from @FECHA_I to @FECHA_F, totals per receipt and SAT concept type.
SELECT R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, 'P' AS Tipo, P.TipoPercepcion AS TipoSAT, SUM(P.ImporteGravado + P.ImporteExento) AS Importe
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
INNER JOIN PercepcionesNomina_INV P ON P.IdComplementoNomina = C.NUM_DOC
WHERE R.EmisorRFC = @RFC AND C.FechaPago BETWEEN @FECHA_I AND @FECHA_F
GROUP BY R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, P.TipoPercepcion
UNION ALL
SELECT R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, 'D', D.TipoDeduccion, SUM(D.Importe)
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
INNER JOIN DeduccionesNomina_INV D ON D.IdComplementoNomina = C.NUM_DOC
WHERE R.EmisorRFC = @RFC AND C.FechaPago BETWEEN @FECHA_I AND @FECHA_F
GROUP BY R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, D.TipoDeduccion

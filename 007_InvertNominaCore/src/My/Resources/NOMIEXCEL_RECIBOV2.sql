-- Payroll receipts of company @RFC paid from @FECHA_I to @FECHA_F, one line per receipt and concept.
SELECT R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, 'P' AS Tipo, P.TipoPercepcion AS TipoSAT, P.Clave, P.Concepto, P.ImporteGravado + P.ImporteExento AS Importe
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
INNER JOIN PercepcionesNomina_INV P ON P.IdComplementoNomina = C.NUM_DOC
WHERE R.EmisorRFC = @RFC AND C.FechaPago BETWEEN @FECHA_I AND @FECHA_F
UNION ALL
SELECT R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, 'D', D.TipoDeduccion, D.Clave, D.Concepto, D.Importe
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
INNER JOIN DeduccionesNomina_INV D ON D.IdComplementoNomina = C.NUM_DOC
WHERE R.EmisorRFC = @RFC AND C.FechaPago BETWEEN @FECHA_I AND @FECHA_F
UNION ALL
SELECT R.EmisorRFC, C.NumEmpleado, R.ReceptorRFC, R.Nombre, C.FechaPago, R.UUID, 'O', O.TipoOtroPago, O.Clave, O.Concepto, O.Importe
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
INNER JOIN OtrosPagosNomina_INV O ON O.IdComplementoNomina = C.NUM_DOC
WHERE R.EmisorRFC = @RFC AND C.FechaPago BETWEEN @FECHA_I AND @FECHA_F

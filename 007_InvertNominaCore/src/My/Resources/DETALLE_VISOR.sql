-- The perceptions of concept @CLAVE of company @RFC in year @ANIO, per worker and month.
SELECT C.NumEmpleado, R.ReceptorRFC, R.Nombre, MONTH(C.FechaPago) AS Mes, P.TipoPercepcion, P.Clave, P.Concepto, SUM(P.ImporteGravado) AS ImporteGravado, SUM(P.ImporteExento) AS ImporteExento
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
INNER JOIN PercepcionesNomina_INV P ON P.IdComplementoNomina = C.NUM_DOC
WHERE R.EmisorRFC = @RFC AND YEAR(C.FechaPago) = @ANIO AND P.TipoPercepcion = @CLAVE AND R.Cancelado = 0
GROUP BY C.NumEmpleado, R.ReceptorRFC, R.Nombre, MONTH(C.FechaPago), P.TipoPercepcion, P.Clave, P.Concepto

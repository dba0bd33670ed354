-- Imported payroll receipts per company and payment date of month @MES of year @ANIO.
SELECT R.EmisorRFC, R.EmisorRazonSocial, C.FechaPago, COUNT(*) AS Recibos, SUM(R.Total) AS Total
FROM ReciboNomina_INV R INNER JOIN ComplementoNomina_INV C ON C.IdReciboNomina = R.NUM_DOC
WHERE YEAR(C.FechaPago) = @ANIO AND MONTH(C.FechaPago) = @MES
GROUP BY R.EmisorRFC, R.EmisorRazonSocial, C.FechaPago
ORDER BY C.FechaPago

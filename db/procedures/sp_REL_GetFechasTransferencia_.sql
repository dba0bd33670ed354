-- The days with captured punches of company @CVEEMPRESA at clock @CVERELOJ not yet transferred,
-- once @HORAS hours have passed since the punch (CLS_RelojDataObject.LoadTransferencia).
SELECT DISTINCT DATEADD(dd, DATEDIFF(dd, 0, FECHA), 0) AS FECHA
FROM dbTBCHECA_CAP
WHERE clave_empresa = @CVEEMPRESA AND CLAVE_RELOJ = @CVERELOJ AND TRANSFER_REGISTRO = 'NO'
  AND DATEDIFF(hh, FECHA, GETDATE()) >= @HORAS
ORDER BY 1;

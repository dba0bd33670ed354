-- sp_ValidaExisteUMA_ @FECHA (CLS_GENERAL.ValidaExisteUMA, NC840011): EXISTE 1 when a UMA value is kept for the date, else 0.
SELECT CASE WHEN EXISTS (SELECT 1 FROM dbCATUMA WHERE date(FECHA) = date(@FECHA)) THEN 1 ELSE 0 END AS EXISTE;

-- The days with punches, per clock, with the number of punches of each day (CLS_RelojDataObject.GetFechasRelojHistorico).
SELECT CLAVE_RELOJ, DATEADD(dd, DATEDIFF(dd, 0, FECHA), 0) AS FECHA, COUNT(*) AS REGISTROS
FROM dbTBCHECA
GROUP BY CLAVE_RELOJ, DATEADD(dd, DATEDIFF(dd, 0, FECHA), 0)
ORDER BY 2 DESC, 1;

-- sp_GetEsInvert_ (CLS_PARAMETROS.GetEsInvert): 1 when the system lets the capture screens choose the operation.
SELECT CASE WHEN (SELECT VALOR FROM dbSISTEMA WHERE PARAMETRO = 'ES_INVERT') = 'SI' THEN 1 ELSE 0 END;

-- sp_CLS_FINIQUITO_GetFiniquitoDetalleByCalculo_ @ID_FINIQUITO (CLS_FINIQUITO.CalculoFiniquito): the lines a new calculation starts
-- from, those captured (the others it works out again).
SELECT ID, CLAVE_CONCEPTO, IFNULL(ID_PRESTAMO, 0) AS ID_PRESTAMO, CAP1 AS cap1, CAP2 AS cap2, CAP3 AS cap3, TOTAL AS total, EXENTO AS exento,
  CAPTURADO AS capturado, 'SI' AS captura
FROM dbFINIQUITOSDET WHERE ID_FINIQUITO = @ID_FINIQUITO AND CAPTURADO = 1 ORDER BY ID;

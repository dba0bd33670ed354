-- sp_CAL_GetMovimientosVigentesAfil_ @CLAVE_TRABAJADOR, @CLAVE_EMPRESA, @fecha_i, @fecha_f (CLS_FINIQUITO.GetFiniquitosHistorialVigencia):
-- the worker's affiliation spells between the dates, each alta or reingreso to the baja after it (or @fecha_f), and its days.
SELECT A.FECHA AS fecha_alta, IFNULL((SELECT MIN(B.FECHA) FROM dbMOVIMIENTOS B WHERE B.CLAVE_TRABAJADOR = A.CLAVE_TRABAJADOR AND B.MOV_TIPO = 'B'
    AND B.FECHA >= A.FECHA AND B.FECHA <= @fecha_f), @fecha_f) AS fecha_baja,
  CAST(julianday(IFNULL((SELECT MIN(B.FECHA) FROM dbMOVIMIENTOS B WHERE B.CLAVE_TRABAJADOR = A.CLAVE_TRABAJADOR AND B.MOV_TIPO = 'B'
    AND B.FECHA >= A.FECHA AND B.FECHA <= @fecha_f), @fecha_f)) - julianday(MAX(A.FECHA, @fecha_i)) + 1 AS INT) AS dias
FROM dbMOVIMIENTOS A
WHERE A.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND IFNULL(A.CLAVE_EMPRESA, @CLAVE_EMPRESA) = @CLAVE_EMPRESA AND A.MOV_TIPO IN ('A', 'R')
  AND A.FECHA <= @fecha_f ORDER BY A.FECHA DESC;

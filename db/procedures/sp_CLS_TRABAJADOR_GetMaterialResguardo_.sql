-- sp_CLS_TRABAJADOR_GetMaterialResguardo_ @CLAVE_EMPRESA, @CLAVE_TRABAJADOR (CLS_TRABAJADOR.GetMaterialResguardo): the materials in the
-- worker's custody, their amounts and the sum of all of them.
SELECT R.id, R.fecha, R.clave, M.nombre AS descripcion, M.costo, R.unidades, M.costo * R.unidades AS importe,
  (SELECT SUM(C.costo * S.unidades) FROM dbTRABMATERIALES S INNER JOIN dbMATERIALES C ON C.clave = S.clave AND C.CLAVE_COMPANIA = S.CLAVE_COMPANIA
   WHERE S.CLAVE_COMPANIA = @CLAVE_EMPRESA AND S.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR) AS suma
FROM dbTRABMATERIALES R INNER JOIN dbMATERIALES M ON M.clave = R.clave AND M.CLAVE_COMPANIA = R.CLAVE_COMPANIA
WHERE R.CLAVE_COMPANIA = @CLAVE_EMPRESA AND R.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR ORDER BY R.fecha, R.id;

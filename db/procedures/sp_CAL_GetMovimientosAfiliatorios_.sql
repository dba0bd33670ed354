-- sp_CAL_GetMovimientosAfiliatorios_ @fecha_i, @fecha_f, @Tiponomina, @CVEEMPRESA (MOD_TABLAS.SetMOVIMIENTOS): the workers'
-- affiliation movements (mov_tipo A hire, R rehire, B leave, M wage change) up to the end of the window.
SELECT M.CLAVE_TRABAJADOR, M.CLAVE_TRABAJADOR AS cve146, M.FECHA AS fecha, M.MOV_TIPO AS mov_tipo, M.SALARIO_DIARIO, M.SALARIO_INTEGRADO
FROM dbMOVIMIENTOS M INNER JOIN dbENC77 E ON E.cve107 = M.CLAVE_TRABAJADOR INNER JOIN dbENC73 N ON E.num75 = N.NUM_DOC
WHERE E.cve340 = @CVEEMPRESA AND N.cve116 = @Tiponomina AND M.FECHA <= @fecha_f
ORDER BY M.CLAVE_TRABAJADOR, M.FECHA;

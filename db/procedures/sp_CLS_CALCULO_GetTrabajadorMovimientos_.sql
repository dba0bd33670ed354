-- sp_CLS_CALCULO_GetTrabajadorMovimientos_ @CLAVE_TRABAJADOR, @fecha_i, @fecha_f (MOD_TABLAS.SetMOVIMIENTOsIndividual): one
-- worker's affiliation movements up to the end of the window.
SELECT M.CLAVE_TRABAJADOR, M.CLAVE_TRABAJADOR AS cve146, M.FECHA AS fecha, M.MOV_TIPO AS mov_tipo, M.SALARIO_DIARIO, M.SALARIO_INTEGRADO
FROM dbMOVIMIENTOS M
WHERE M.CLAVE_TRABAJADOR = @CLAVE_TRABAJADOR AND M.FECHA <= @fecha_f
ORDER BY M.FECHA;

-- sp_CLS_PARAMETROS_GetParametrosProyeccion_ @CLAVE_EMPRESA, @EJERCICIO (CLS_PARAMETROS.LoadParametrosSistemaProyeccion, NC410012): the
-- parameters (PARAMETRO, VALOR) of the company's projection of the fiscal year.
SELECT PARAMETRO, VALOR FROM dbPARAMETROS_PROY WHERE CLAVE_EMPRESA = @CLAVE_EMPRESA AND EJERCICIO = @EJERCICIO;

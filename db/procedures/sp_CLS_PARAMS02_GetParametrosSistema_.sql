-- sp_CLS_PARAMS02_GetParametrosSistema_ (CLS_PARAMS02.LoadParametrosSistema): the system's parameters.
SELECT PARAMETRO, VALOR FROM dbPARAMS02 WHERE CLAVE_COMPANIA IS NULL;

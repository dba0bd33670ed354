-- sp_CLS_PARAMS02_GetParametrosSistema_ (CLS_PARAMS02.LoadParametrosSistema): the system's parameters.
SELECT PARAMETRO, VALOR FROM dbPARAMETROS02 WHERE CLAVE_EMPRESA IS NULL;

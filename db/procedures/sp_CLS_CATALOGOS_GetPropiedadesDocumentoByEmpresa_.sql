-- sp_CLS_CATALOGOS_GetPropiedadesDocumentoByEmpresa_ @CLAVE, @CVEEMP (CLS_GENERAL.GetPropiedadesDocumentoByEmpresa): the company's contract
-- type with its file and category (0 eventual, else planta).
SELECT CLAVE AS clave, DESCRIPCION AS descripcion, ruta, categoria FROM dbTIPOSCONTRATOS WHERE CLAVE = @CLAVE AND CLAVE_COMPANIA = @CVEEMP;

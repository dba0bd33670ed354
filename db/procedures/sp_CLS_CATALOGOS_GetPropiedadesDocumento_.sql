-- sp_CLS_CATALOGOS_GetPropiedadesDocumento_ @CLAVE (CLS_GENERAL.GetPropiedadesDocumento, NC430011, NC430013): the contract type with its file and
-- category (0 eventual, else planta), as sp_CLS_CATALOGOS_GetPropiedadesDocumentoByEmpresa_ gives it, in any company.
SELECT CLAVE AS clave, DESCRIPCION AS descripcion, ruta, categoria FROM dbTIPOSCONTRATOS WHERE CLAVE = @CLAVE;

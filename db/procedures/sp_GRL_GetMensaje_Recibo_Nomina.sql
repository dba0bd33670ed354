-- sp_GRL_GetMensaje_Recibo_Nomina @CLAVE_COMPANIA (CLS_GENERAL.GetCatalogoMensajeRecibos, NC490010): the company's receipt message, empty when none
-- is kept yet.
SELECT C.CLAVE_COMPANIA, C.nombre_compania, IFNULL(M.mensaje, '') AS mensaje FROM (SELECT cve153 AS CLAVE_COMPANIA, txt204 AS nombre_compania FROM dbENC102) C
  LEFT JOIN dbMENSAJE_RECIBO M ON M.CLAVE_COMPANIA = C.CLAVE_COMPANIA WHERE IFNULL(@CLAVE_COMPANIA, '') IN ('', C.CLAVE_COMPANIA);
